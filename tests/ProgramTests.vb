Imports System.Reflection
Imports System.Text.RegularExpressions
Imports ASCOM.DriverAccess
Imports ASCOM.Utilities
Imports FensaNix
Imports Microsoft.VisualBasic.ApplicationServices
Imports Xunit

''' <summary>The program's jobs, through Form1 as the program joins it.</summary>
Public Class ProgramTests

    ''' <summary>
    ''' Registered as a Telescope by ConnectScope and by the telescope test, so a Telescope can be
    ''' created for it.
    ''' </summary>
    Private Const Scope As String = "Test.Telescope"

    ''' <summary>Opens the main window and connects it to a controller in this state.</summary>
    Private Shared Function Connected(Optional roof As String = "closed", Optional inputs As String = "0000", Optional config As String = "0000") As Form1
        ' The defaults give a closed roof, all four inputs at 0 and no switch configured.
        Plug(roof, inputs, config)
        Dim form As New Form1()
        form.Show()
        Part(Of Button)(form, "btn_Connect").PerformClick()
        ' lblState stays empty until a poll fills it, so waiting for text makes each test start
        ' from a controller that has been read.
        WaitFor(Function() Part(Of Label)(form, "lblState").Text <> "")
        Return form
    End Function

    ''' <summary>Disconnects the window, as the user does before leaving, and closes it.</summary>
    Private Shared Sub Leave(form As Form1)
        ' A click on a connected form disconnects it, so the click is made only while isconnected
        ' is True; on a disconnected form it would connect again.
        If Part(Of Boolean)(form, "isconnected") Then
            Part(Of Button)(form, "btn_Connect").PerformClick()
        End If
        ' Dispose rather than Close, so the form is gone before the next test opens its own.
        form.Dispose()
    End Sub

    ''' <summary>Registers the test mount in the profile and connects it through the window.</summary>
    Private Shared Sub ConnectScope(form As Form1)
        ' The Telescope class refuses a ProgID that the Telescope profile lacks, so the mount is
        ' registered before btnConnect creates it.
        Call New Profile With {.DeviceType = "Telescope"}.Register(Scope, "Test mount")
        Part(Of CheckBox)(form, "chk_mount").Checked = True
        ' Set directly rather than through btnChoose, before btnConnect is clicked.
        Settings()("scopechoice") = Scope
        Part(Of Button)(form, "btnConnect").PerformClick()
    End Sub

    ''' <summary>Runs the click, noting the roof label and the relays every 20 ms while it runs.</summary>
    Private Shared Function Watch(click As Action, form As Form1) As List(Of String)
        Dim seen As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread, so samples are taken only while the
        ' click's code pumps messages, as Form1's waits do with DoEvents.
        Dim sample As New Timer With {.Interval = 20}
        ' Each sample is the state label and the relays joined by a bar, such as Moving 25%|001.
        AddHandler sample.Tick, Sub() seen.Add(Part(Of Label)(form, "lblState").Text & "|" & State("relays"))
        sample.Start()
        Try
            click()
        Finally
            ' Stopped in Finally so that a click that throws leaves no timer adding to the list.
            sample.Stop()
        End Try
        Return seen
    End Function

    <Fact>
    Public Sub StartOpensForm1WithItsControlsDisabledAndTheCountersHidden()
        Dim opened As Form = Nothing
        Dim disabled, counters As Boolean
        Ui.Run(Sub()
                   ' MyApplication is Friend, so it is created by reflection with nonPublic True;
                   ' Run shows Form1 as the main form and returns once that form is closed.
                   Dim app As WindowsFormsApplicationBase = CType(Activator.CreateInstance(GetType(Form1).Assembly.GetType("My.MyApplication"), True), WindowsFormsApplicationBase)
                   ' Fires once, 300 ms after the start, reads the form and closes it, which ends
                   ' Run; the results are asserted after Ui.Run returns.
                   Dim look As New Timer With {.Interval = 300}
                   AddHandler look.Tick, Sub()
                                             look.Stop()
                                             opened = Application.OpenForms.Cast(Of Form)().First()
                                             ' Disabled here means Raise, the first safety box and
                                             ' Set are all off while Connect stays on.
                                             disabled = Not Part(Of Button)(opened, "btn_Raise").Enabled AndAlso Not Part(Of CheckBox)(opened, "chkSafe1").Enabled AndAlso
                                                        Not Part(Of Button)(opened, "btnSet").Enabled AndAlso Part(Of Button)(opened, "btn_Connect").Enabled
                                             ' True if either count box shows.
                                             counters = Part(Of TextBox)(opened, "txtCounterOpen").Visible OrElse Part(Of TextBox)(opened, "txtCounterClose").Visible
                                             opened.Close()
                                         End Sub
                   look.Start()
                   app.Run({})
               End Sub)
        Assert.IsType(Of Form1)(opened)
        Assert.True(disabled)
        Assert.False(counters)
    End Sub

    <Fact>
    Public Sub ConnectFindsTheControllerReadsItsSwitchesAndRoofOrSaysItIsMissing()
        Ui.Run(Sub()
                   Dim form As New Form1()
                   form.Show()
                   ' No Plug comes before this click, and it finds no controller: one message, and
                   ' Raise left disabled.
                   Part(Of Button)(form, "btn_Connect").PerformClick()
                   Assert.Equal({"No FensaNix Controller Detected."}, Shown)
                   Assert.False(Part(Of Button)(form, "btn_Raise").Enabled)
                   form.Dispose()

                   ' The config string sets the four safety boxes in order, 1 as checked: 1011
                   ' gives True, False, True, True.
                   form = Connected(roof:="open", config:="1011")
                   Assert.Equal("Connected", Part(Of Button)(form, "btn_Connect").Text)
                   Assert.True(Part(Of Button)(form, "btn_Raise").Enabled)
                   Assert.Equal({True, False, True, True}, {"chkSafe1", "chkSafe2", "chkSafe3", "chkSafe4"}.Select(Function(name) Part(Of CheckBox)(form, name).Checked))
                   ' An open roof reads Opened once the poll has run.
                   WaitFor(Function() Part(Of Label)(form, "lblState").Text = "Opened")
                   Leave(form)
               End Sub)
    End Sub

    <Fact>
    Public Sub SecondConnectClickReleasesThePipesAndDisablesTheControls()
        Ui.Run(Sub()
                   Dim form As Form1 = Connected()
                   ' The second click disconnects: both pipe handles go to zero, the poll timer
                   ' stops and Raise is disabled again.
                   Part(Of Button)(form, "btn_Connect").PerformClick()
                   Assert.Equal(IntPtr.Zero, Part(Of IntPtr)(form, "_OBS_OUT_PIPE"))
                   Assert.Equal(IntPtr.Zero, Part(Of IntPtr)(form, "_OBS_IN_PIPE"))
                   Assert.False(Part(Of Timer)(form, "tmrPoll").Enabled)
                   Assert.False(Part(Of Button)(form, "btn_Raise").Enabled)
                   ' Already disconnected, so the form is disposed without Leave.
                   form.Dispose()
               End Sub)
    End Sub

    <Fact>
    Public Sub PollingFollowsTheRoofAndInputsAndStopsOnAManualMove()
        Ui.Run(Sub()
                   ' Inputs 1010 light lS1 and lS3 DarkGreen and leave lS2 and lS4 DarkRed, one
                   ' lamp for each character.
                   Dim form As Form1 = Connected(inputs:="1010")
                   Dim label As Label = Part(Of Label)(form, "lblState")
                   WaitFor(Function() label.Text = "Closed")
                   Assert.Equal(Color.DarkGreen, Part(Of Label)(form, "lblClose").BackColor)
                   Assert.Equal({Color.DarkGreen, Color.DarkRed, Color.DarkGreen, Color.DarkRed}, {"lS1", "lS2", "lS3", "lS4"}.Select(Function(name) Part(Of Label)(form, name).BackColor))
                   SetState("roof", "open")
                   WaitFor(Function() label.Text = "Opened" AndAlso Part(Of Label)(form, "lblOpen").BackColor = Color.DarkGreen)
                   SetState("roof", "moving")
                   SetState("inputs", "0101")
                   ' 0101 flips the lamps, lS4 turning green and lS1 red, while a moving roof
                   ' reads Moving.
                   WaitFor(Function() label.Text = "Moving" AndAlso Part(Of Label)(form, "lS4").BackColor = Color.DarkGreen)
                   Assert.Equal(Color.DarkRed, Part(Of Label)(form, "lS1").BackColor)
                   ' With manual at 1 the poll timer turns itself off.
                   SetState("manual", "1")
                   WaitFor(Function() Not Part(Of Timer)(form, "tmrPoll").Enabled)
                   SetState("manual", "0")
                   SetState("roof", "closed")
                   ' The label reaching Closed shows the roof is read again once manual is back at
                   ' 0.
                   WaitFor(Function() label.Text = "Closed")
                   Leave(form)
               End Sub)
    End Sub

    <Fact>
    Public Sub RaiseOpensAClosedRoofAndClosesAnOpenOneWithProgressCountsAndRelay5()
        Ui.Run(Sub()
                   ' Config 1000 arms the first switch and inputs 1000 satisfy it, so Raise may
                   ' move the roof.
                   Dim form As Form1 = Connected(inputs:="1000", config:="1000")
                   Dim raise As Button = Part(Of Button)(form, "btn_Raise")
                   ' The asserts fit a percent taken against this count: the move ends after 100
                   ' counts, which the box holds afterwards, so with 200 entered progress stops at
                   ' 50% (100/200).
                   Part(Of TextBox)(form, "txtCounterOpen").Text = "200"
                   ' Relay5 switches the third relay, 001, for the length of the move; it reads
                   ' 000 again when the click returns.
                   Part(Of CheckBox)(form, "chkRelay5").Checked = True
                   Dim seen As List(Of String) = Watch(AddressOf raise.PerformClick, form)
                   Assert.Equal("open", State("roof"))
                   Assert.Equal("000", State("relays"))
                   Assert.Contains(seen, Function(text) Regex.IsMatch(text, "^Moving ([1-9]|[1-4]\d|50)%\|001$"))
                   Assert.DoesNotContain(seen, Function(text) Regex.IsMatch(text, "^Moving (5[1-9]|[6-9]\d|\d{3})%"))
                   Assert.Equal("100", Part(Of TextBox)(form, "txtCounterOpen").Text)

                   Part(Of CheckBox)(form, "chkRelay5").Checked = False
                   ' With 100 entered the close may show any percent from 1 to 99, the relays stay
                   ' at 000 as Relay5 is now off, and the box keeps 100.
                   Part(Of TextBox)(form, "txtCounterClose").Text = "100"
                   seen = Watch(AddressOf raise.PerformClick, form)
                   Assert.Equal("closed", State("roof"))
                   Assert.Contains(seen, Function(text) Regex.IsMatch(text, "^Moving [1-9]\d?%\|000$"))
                   Assert.Equal("100", Part(Of TextBox)(form, "txtCounterClose").Text)
                   Leave(form)
               End Sub)
    End Sub

    <Fact>
    Public Sub RaiseRefusesUnsafeSwitchesAndARoofNeitherOpenNorClosed()
        Ui.Run(Sub()
                   ' Inputs 0100 refuse the raise even with no switch configured.
                   Dim form As Form1 = Connected(inputs:="0100")
                   Part(Of Button)(form, "btn_Raise").PerformClick()
                   Assert.Equal({"Safety switches are not in the safe position. Cannot continue this operation."}, Shown)
                   ' The pump gives a move that had started time to change the roof; it must still
                   ' read closed.
                   Pump(0.5)
                   Assert.Equal("closed", State("roof"))
                   Leave(form)

                   ' Shown holds every message of the test so far, so it is emptied before the
                   ' second case.
                   Shown.Clear()
                   ' A moving roof is neither open nor closed, so Raise refuses and the roof stays
                   ' moving.
                   form = Connected(roof:="moving")
                   Part(Of Button)(form, "btn_Raise").PerformClick()
                   Assert.Equal({"Roof is not open or closed"}, Shown)
                   Pump(0.5)
                   Assert.Equal("moving", State("roof"))
                   Leave(form)
               End Sub)
    End Sub

    <Fact>
    Public Sub SetSavesTheSwitchesToTheDomeProfileAndTheController()
        Ui.Run(Sub()
                   Dim form As Form1 = Connected()
                   ' chkSafe1 to chkSafe4 are saved as Safe1, Safe2, Alarm1 and Alarm2: checking
                   ' the first and fourth gives True, False, False, True in the Dome profile and
                   ' 1001 on the controller.
                   Part(Of CheckBox)(form, "chkSafe1").Checked = True
                   Part(Of CheckBox)(form, "chkSafe4").Checked = True
                   Part(Of Button)(form, "btnSet").PerformClick()
                   Dim dome As New Profile With {.DeviceType = "Dome"}
                   Assert.Equal({"True", "False", "False", "True"}, {"Safe1", "Safe2", "Alarm1", "Alarm2"}.Select(Function(name) dome.GetValue("ASCOM.FensaNix.Dome", name)))
                   Assert.Equal("1001", State("config"))
                   Leave(form)

                   ' Connecting again with the controller's saved config brings the fourth box
                   ' back checked.
                   form = Connected(config:=State("config"))
                   Assert.True(Part(Of CheckBox)(form, "chkSafe4").Checked)
                   Leave(form)
               End Sub)
    End Sub

    <Fact>
    Public Sub TelescopeIsChosenConnectedParkedAndUnparked()
        Ui.Run(Sub()
                   ' Not a registered Telescope, so the Chooser opens with nothing selected until
                   ' the answer function picks Scope.
                   Settings()("scopechoice") = "Scope State"
                   Dim form As Form1 = Connected()
                   Call New Profile With {.DeviceType = "Telescope"}.Register(Scope, "Test mount")
                   Dim mount As CheckBox = Part(Of CheckBox)(form, "chk_mount")
                   ' Checking chk_mount enables the mount buttons and unchecking it disables them;
                   ' Park before connecting only shows a message.
                   mount.Checked = True
                   Assert.True(Part(Of Button)(form, "btnPark").Enabled)
                   mount.Checked = False
                   Assert.False(Part(Of Button)(form, "btnChoose").Enabled)
                   mount.Checked = True
                   Part(Of Button)(form, "btnPark").PerformClick()
                   Assert.Equal({"Connect the telescope first"}, Shown)

                   ' Picks the registered mount in the Chooser's single list and presses its OK
                   ' button; the choice then reaches lblScope through the scopechoiceChanged
                   ' event.
                   Ui.Answer = Function(dialog)
                                   dialog.Controls.OfType(Of ListBox)().Single().SelectedItem = Scope
                                   CType(dialog.AcceptButton, Button).PerformClick()
                                   Return True
                               End Function
                   Part(Of Button)(form, "btnChoose").PerformClick()
                   Assert.Equal(Scope, Part(Of Label)(form, "lblScope").Text)

                   ' The Telescope starts parked, so the label reads Parked; each Park click
                   ' changes the label at once, while the button text follows later, hence the
                   ' waits.
                   Part(Of Button)(form, "btnConnect").PerformClick()
                   Assert.Equal("Connected", Part(Of Button)(form, "btnConnect").Text)
                   Assert.Equal("Parked", Part(Of Label)(form, "lblPark").Text)
                   Part(Of Button)(form, "btnPark").PerformClick()
                   Assert.Equal("Unparked", Part(Of Label)(form, "lblPark").Text)
                   WaitFor(Function() Part(Of Button)(form, "btnPark").Text = "Park")
                   Part(Of Button)(form, "btnPark").PerformClick()
                   Assert.Equal("Parked", Part(Of Label)(form, "lblPark").Text)
                   WaitFor(Function() Part(Of Button)(form, "btnPark").Text = "UnPark")
                   Leave(form)
               End Sub)
    End Sub

    <Fact>
    Public Sub StartupNeedsTheTelescopeThenUnparksOpensAndRaisesThePier()
        Ui.Run(Sub()
                   Dim form As Form1 = Connected()
                   WaitFor(Function() Part(Of Label)(form, "lblState").Text = "Closed")
                   Part(Of Button)(form, "btnStartup").PerformClick()
                   Assert.Equal({"Connect the telescope first"}, Shown)

                   ConnectScope(form)
                   Part(Of CheckBox)(form, "chkSkipUnpark").Checked = True
                   Part(Of CheckBox)(form, "chkPier").Checked = False
                   Part(Of Button)(form, "btnStartup").PerformClick()
                   ' With chkSkipUnpark the mount stays parked, and with chkPier off the roof
                   ' opens without the pier relay, so the relays read 000.
                   Assert.True(Part(Of Telescope)(form, "myscope").AtPark)
                   Assert.Equal("open", State("roof"))
                   Assert.Equal("000", State("relays"))

                   ' A shutdown without the pier leaves the next startup nothing to wait for.
                   WaitFor(Function() Part(Of Label)(form, "lblState").Text = "Opened")
                   Part(Of Button)(form, "btnShutdown").PerformClick()
                   WaitFor(Function() Part(Of Label)(form, "lblState").Text = "Closed")
                   Part(Of CheckBox)(form, "chkSkipUnpark").Checked = False
                   Part(Of CheckBox)(form, "chkPier").Checked = True
                   Part(Of TextBox)(form, "txtPier").Text = "1"
                   ' Now the mount is unparked and the roof opened while the pier relay, 100, is
                   ' still on when the click returns; it goes off within the wait below.
                   Part(Of Button)(form, "btnStartup").PerformClick()
                   Assert.False(Part(Of Telescope)(form, "myscope").AtPark)
                   Assert.Equal("open", State("roof"))
                   Assert.Equal("100", State("relays"))
                   WaitFor(Function() State("relays") = "000", 4)
                   Leave(form)
               End Sub)
    End Sub

    <Fact>
    Public Sub ShutdownParksLowersThePierAndClosesTheRoof()
        Ui.Run(Sub()
                   Dim form As Form1 = Connected(roof:="open")
                   WaitFor(Function() Part(Of Label)(form, "lblState").Text = "Opened")
                   ConnectScope(form)
                   ' Unparked first so that the assert after Shutdown shows Shutdown parked it.
                   Part(Of Telescope)(form, "myscope").Unpark()
                   Part(Of CheckBox)(form, "chkPier").Checked = True
                   Part(Of TextBox)(form, "txtPierdown").Text = "1"
                   ' During the lowering the label reads Pier Lowering and the second relay, 010,
                   ' is on.
                   Dim seen As List(Of String) = Watch(AddressOf Part(Of Button)(form, "btnShutdown").PerformClick, form)
                   Assert.Contains("Pier Lowering|010", seen)
                   Assert.True(Part(Of Telescope)(form, "myscope").AtPark)
                   Assert.Equal("closed", State("roof"))
                   Assert.Equal("000", State("relays"))

                   ' Again with the roof closed, clearing the lowering time after two seconds: the pier stops and the roof stays closed.
                   WaitFor(Function() Part(Of Label)(form, "lblState").Text = "Closed")
                   Part(Of TextBox)(form, "txtPierdown").Text = "5"
                   ' Its ticks run only while Shutdown pumps messages; once secondcount reaches 2
                   ' it empties txtPierdown while the pier is still lowering.
                   Dim edit As New Timer With {.Interval = 50}
                   AddHandler edit.Tick, Sub()
                                             If Part(Of Integer)(form, "secondcount") >= 2 Then
                                                 edit.Stop()
                                                 Part(Of TextBox)(form, "txtPierdown").Text = ""
                                             End If
                                         End Sub
                   edit.Start()
                   Part(Of Button)(form, "btnShutdown").PerformClick()
                   Assert.Equal("closed", State("roof"))
                   Assert.Equal("000", State("relays"))
                   Leave(form)
               End Sub)
    End Sub

    <Fact>
    Public Sub UnsafeWeatherShowsAndShutsDownOnceUntilItIsSafeAgain()
        Ui.Run(Sub()
                   ' The weather check reads IsSafe under this SafetyMonitor ProgID from the
                   ' profile, so each write below changes what the form's next poll sees.
                   Dim weather As New Profile With {.DeviceType = "SafetyMonitor"}
                   Const monitor As String = "ASCOM.ValdaniaWeatherDeluxe.SafetyMonitor"
                   weather.WriteValue(monitor, "IsSafe", "True")
                   Dim form As Form1 = Connected(roof:="open")
                   ConnectScope(form)
                   Part(Of Telescope)(form, "myscope").Unpark()
                   Part(Of CheckBox)(form, "chkWeather").Checked = True
                   Part(Of CheckBox)(form, "chkShutdown").Checked = True
                   ' With both boxes checked, an unsafe reading shuts down, parking the mount and
                   ' closing the roof.
                   WaitFor(Function() Part(Of Label)(form, "lblWeather").Text = "Safe" AndAlso Part(Of Label)(form, "lblState").Text = "Opened")

                   weather.WriteValue(monitor, "IsSafe", "False")
                   WaitFor(Function() State("roof") = "closed" AndAlso Part(Of Label)(form, "lblWeather").Text = "Unsafe")
                   Assert.True(Part(Of Telescope)(form, "myscope").AtPark)

                   ' Still unsafe, yet Raise opens the roof and it stays open through the pump, so
                   ' the shutdown is not repeated until a safe reading has come in between.
                   Part(Of Button)(form, "btn_Raise").PerformClick()
                   Pump(1.5)
                   Assert.Equal("open", State("roof"))

                   ' A reading that is no Boolean counts as unsafe.
                   weather.WriteValue(monitor, "IsSafe", "True")
                   WaitFor(Function() Part(Of Label)(form, "lblWeather").Text = "Safe")
                   weather.WriteValue(monitor, "IsSafe", "Unknown")
                   WaitFor(Function() State("roof") = "closed" AndAlso Part(Of Label)(form, "lblWeather").Text = "Unsafe")
                   Leave(form)
               End Sub)
    End Sub

    <Fact>
    Public Sub ArmedAlarmShowsTheAlarmDialogWhenAnAlarmInputTrips()
        Ui.Run(Sub()
                   ' Config 0010 arms the third switch as an alarm, Alarm1 in the profile, and
                   ' input 3 reads 1.
                   Dim form As Form1 = Connected(inputs:="0010", config:="0010")
                   Dim alarm As Button = Part(Of Button)(form, "btn_alarm")
                   ' Shortened to 100 ms so the wait for Active below stays short.
                   Part(Of Timer)(form, "tmralarm").Interval = 100
                   ' Two clicks arm and cancel, leaving Set Alarm; the third starts Activating,
                   ' which turns to Active after the timer.
                   alarm.PerformClick()
                   alarm.PerformClick()
                   Pump(0.5)
                   Assert.Equal("Set Alarm", alarm.Text)
                   alarm.PerformClick()
                   Assert.Equal("Activating", alarm.Text)
                   WaitFor(Function() alarm.Text = "Active")
                   ' While input 3 stays at 1 the armed alarm shows nothing.
                   Pump(1)
                   Assert.Empty(Shown)

                   ' Input 3 dropping to 0 trips it: the alarm form is shown, the button reads
                   ' Alert and alarmactive is cleared; one more click resets the button to Set
                   ' Alarm.
                   SetState("inputs", "0000")
                   WaitFor(Function() Shown.Count > 0)
                   Assert.Equal({"Alarm"}, Shown)
                   Assert.Equal("Alert", alarm.Text)
                   Assert.False(Part(Of Boolean)(form, "alarmactive"))
                   alarm.PerformClick()
                   Assert.Equal("Set Alarm", alarm.Text)
                   Leave(form)
               End Sub)
    End Sub

    <Fact>
    Public Sub PierJogAndTwelveVoltButtonsSwitchTheirRelays()
        Ui.Run(Sub()
                   Dim form As Form1 = Connected()
                   ' Holding btnRaise keeps the first relay on, 100, and holding btnLower the
                   ' second, 010; releasing either switches it off.
                   Mouse(Part(Of Button)(form, "btnRaise"), True)
                   Assert.Equal("100", State("relays"))
                   Mouse(Part(Of Button)(form, "btnRaise"), False)
                   Mouse(Part(Of Button)(form, "btnLower"), True)
                   Assert.Equal("010", State("relays"))
                   Mouse(Part(Of Button)(form, "btnLower"), False)
                   Assert.Equal("000", State("relays"))
                   ' btn12v toggles the third relay, 001, together with its lamp.
                   Part(Of Button)(form, "btn12v").PerformClick()
                   Assert.Equal("001", State("relays"))
                   Assert.Equal(Color.DarkGreen, Part(Of Label)(form, "lbl12v").BackColor)
                   Part(Of Button)(form, "btn12v").PerformClick()
                   Assert.Equal("000", State("relays"))
                   Leave(form)
               End Sub)
    End Sub

    <Fact>
    Public Sub PullingOutTheControllerReleasesThePipesAndDisablesTheControls()
        Ui.Run(Sub()
                   Dim form As Form1 = Connected()
                   ' No click is made: pulling the controller out alone disables Raise and zeroes
                   ' both pipe handles.
                   SetState("attached", "0")
                   WaitFor(Function() Not Part(Of Button)(form, "btn_Raise").Enabled)
                   Assert.Equal(IntPtr.Zero, Part(Of IntPtr)(form, "_OBS_OUT_PIPE"))
                   Assert.Equal(IntPtr.Zero, Part(Of IntPtr)(form, "_OBS_IN_PIPE"))
                   form.Dispose()
               End Sub)
    End Sub

    <Fact>
    Public Sub SettingsAreKeptAtExitAndPierSecondsMustBeNumeric()
        Ui.Run(Sub()
                   ' The shared MyApplication from My.MyProject.Application, reached by reflection
                   ' as that property is not public.
                   Dim app As WindowsFormsApplicationBase = CType(GetType(Form1).Assembly.GetType("My.MyProject").GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), WindowsFormsApplicationBase)
                   Dim look As New Timer With {.Interval = 300}
                   AddHandler look.Tick, Sub()
                                             look.Stop()
                                             Dim opened As Form = Application.OpenForms.Cast(Of Form)().First()
                                             ' At exit the text abc is refused with one message
                                             ' and kept as 0, while 8, the pier box and 123 are
                                             ' saved.
                                             Part(Of TextBox)(opened, "txtPier").Text = "abc"
                                             Part(Of TextBox)(opened, "txtPierdown").Text = "8"
                                             Part(Of CheckBox)(opened, "chkPier").Checked = True
                                             Part(Of TextBox)(opened, "txtCounterOpen").Text = "123"
                                             opened.Close()
                                         End Sub
                   look.Start()
                   app.Run({})
                   Assert.Equal({"Enter a numeric value."}, Shown)

                   ' Reload drops this unsaved 1 and reads back the 8 saved at exit, which the new
                   ' form shows.
                   Settings()("pierlower") = "1"
                   Settings().Reload()
                   Dim form As New Form1()
                   Assert.Equal("0", Part(Of TextBox)(form, "txtPier").Text)
                   Assert.Equal("8", Part(Of TextBox)(form, "txtPierdown").Text)
                   Assert.True(Part(Of CheckBox)(form, "chkPier").Checked)
                   Assert.Equal("123", Part(Of TextBox)(form, "txtCounterOpen").Text)
                   Assert.Equal("Enabled Mount Control", Part(Of CheckBox)(form, "chk_mount").Text)
                   form.Dispose()
               End Sub)
    End Sub

    <Fact>
    Public Sub ExitEndsTheProgramEvenWhenClickedWhileAPollPumpsMessages()
        Dim closed As Boolean
        Ui.Run(Sub()
                   ' A new MyApplication, whose Startup handler ends the run from the message loop
                   ' once the main form is disposed.
                   Dim app As WindowsFormsApplicationBase = CType(Activator.CreateInstance(GetType(Form1).Assembly.GetType("My.MyApplication"), True), WindowsFormsApplicationBase)
                   Dim look As New Timer With {.Interval = 300}
                   AddHandler look.Tick, Sub()
                                             look.Stop()
                                             Dim opened As Form = Application.OpenForms.Cast(Of Form)().First()
                                             ' Exit is clicked inside a timer tick and DoEvents
                                             ' then pumps as a poll would; the form is already
                                             ' disposed by then, and Run returning lets the test
                                             ' reach its assert.
                                             Part(Of Button)(opened, "btnExit").PerformClick()
                                             closed = opened.IsDisposed
                                             Application.DoEvents()
                                         End Sub
                   look.Start()
                   app.Run({})
               End Sub)
        Assert.True(closed)
    End Sub

End Class
