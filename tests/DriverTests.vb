Imports System.IO
Imports System.Threading
Imports ASCOM
Imports ASCOM.DeviceInterface
Imports ASCOM.FensaNix
Imports ASCOM.Utilities
Imports Xunit

''' <summary>The Dome driver's jobs, through IDomeV2 as an astronomy program calls it.</summary>
Public Class DriverTests

    ''' <summary>
    ''' The ProgID under which RegisterASCOM files the driver in the Dome profile; every read and
    ''' write through Stored uses it as the key.
    ''' </summary>
    Private Const Driver As String = "ASCOM.FensaNix.Dome"
    ''' <summary>
    ''' Shared by all tests; the Profile class keeps nothing but DeviceType and reads the driver's
    ''' file again on each call, so it sees what the driver wrote a moment before.
    ''' </summary>
    Private Shared ReadOnly Stored As New Profile With {.DeviceType = "Dome"}

    ''' <summary>Registers the driver as its installer does and creates it as a host does.</summary>
    Private Shared Function Created(ParamArray values As String()) As IDomeV2
        ' Registration writes only the values that are missing, as the register test shows by
        ' keeping Safe1=True, so it goes first and the values written below then replace its
        ' defaults.
        Dome.RegisterASCOM(GetType(Dome))
        For Each value As String In values
            ' Each argument is name=value: "RaisePierSecs=3" stores 3 under RaisePierSecs; any
            ' text after a second equals sign is dropped.
            Stored.WriteValue(Driver, value.Split("="c)(0), value.Split("="c)(1))
        Next
        ' The values are in the profile before the driver exists, which the trace test relies on:
        ' the Trace Level stored beforehand decides whether the driver created here logs.
        Return New Dome()
    End Function

    ''' <summary>
    ''' Setting Connected can leave it False, as it does when no controller is plugged in, so
    ''' callers that need a connection plug one in first.
    ''' </summary>
    Private Shared Function Connected(ParamArray values As String()) As IDomeV2
        Dim dome As IDomeV2 = Created(values)
        dome.Connected = True
        Return dome
    End Function

    ''' <summary>
    ''' Disconnecting first releases the tray window and its pipes before the driver is disposed.
    ''' </summary>
    Private Shared Sub Leave(dome As IDomeV2)
        dome.Connected = False
        dome.Dispose()
    End Sub

    ''' <summary>Runs the move, noting the relays every 20 ms from another thread while it runs.</summary>
    Private Shared Function Relays(move As Action) As List(Of String)
        ' Filled by the watcher thread and read by the caller only after Join, so no sample is
        ' added once the list has been returned.
        Dim seen As New List(Of String)
        ' Captured by both lambdas; clearing it in Finally ends the watcher's loop even when the
        ' move throws, and Join then waits for its last sample.
        Dim running As Boolean = True
        Dim watcher As New Thread(Sub()
                                      While running
                                          seen.Add(State("relays"))
                                          ' At 20 ms a relay held for a one-second pier move is
                                          ' seen about 50 times, while one held well under 20 ms
                                          ' can be missed.
                                          Thread.Sleep(20)
                                      End While
                                  End Sub)
        watcher.Start()
        Try
            move()
        Finally
            running = False
            watcher.Join()
        End Try
        Return seen
    End Function

    <Fact>
    Public Sub RegisterWritesTheMissingDefaultsAndUnregisterRemovesTheDriver()
        Ui.Run(Sub()
                   ' Written before registering so the test can check that RegisterASCOM keeps an
                   ' existing value and writes defaults only where none is stored.
                   Stored.WriteValue(Driver, "Safe1", "True")
                   Dome.RegisterASCOM(GetType(Dome))
                   Assert.Equal("FensaNix Dome", Stored.GetValue(Driver, ""))
                   ' Pairs with the names in order: Safe1 keeps the True written above, the other
                   ' flags default to False and both pier times to 0.
                   Assert.Equal({"False", "True", "False", "False", "False", "False", "False", "0", "0"},
                                {"DomeState", "Safe1", "Safe2", "Alarm1", "Alarm2", "RaisePier", "LowerPier", "RaisePierSecs", "LowerPierSecs"}.Select(Function(name) Stored.GetValue(Driver, name)))
                   Dome.UnregisterASCOM(GetType(Dome))
                   ' Unregistering deletes the driver's file, so a read with no default gives
                   ' String.Empty.
                   Assert.Equal("", Stored.GetValue(Driver, "Safe1"))
               End Sub)
    End Sub

    <Fact>
    Public Sub SetupDialogShowsTheProfileAndOkWritesItBack()
        ' Set inside the answer function and checked at the end, after Ui.Run has returned.
        Dim filled As String = Nothing
        Ui.Run(Sub()
                   ' LowerPier keeps its registered False and Trace Level is unset, so the dialog
                   ' should open reading True, False, 3, 4, False, the string checked at the end.
                   Dim dome As IDomeV2 = Created("RaisePier=True", "RaisePierSecs=3", "LowerPierSecs=4")
                   ' The answer function first records what the dialog shows, then edits it and
                   ' clicks OK, so the values checked below are the ones OK wrote back.
                   Ui.Answer = Function(dialog)
                                   filled = String.Join(",", Part(Of CheckBox)(dialog, "chkRaise").Checked, Part(Of CheckBox)(dialog, "chkLower").Checked,
                                                        Part(Of TextBox)(dialog, "txtRaiseSecs").Text, Part(Of TextBox)(dialog, "txtLowerSecs").Text, Part(Of CheckBox)(dialog, "chkTrace").Checked)
                                   Part(Of CheckBox)(dialog, "chkRaise").Checked = False
                                   Part(Of CheckBox)(dialog, "chkLower").Checked = True
                                   Part(Of TextBox)(dialog, "txtLowerSecs").Text = "6"
                                   Part(Of CheckBox)(dialog, "chkTrace").Checked = True
                                   Part(Of Button)(dialog, "OK_Button").PerformClick()
                                   Return True
                               End Function
                   dome.SetupDialog()
                   ' txtRaiseSecs was not touched, so RaisePierSecs stays 3; COM Port reads COM1
                   ' although no control in the answer set it.
                   Assert.Equal({"False", "True", "3", "6", "True", "COM1"},
                                {"RaisePier", "LowerPier", "RaisePierSecs", "LowerPierSecs", "Trace Level", "COM Port"}.Select(Function(name) Stored.GetValue(Driver, name)))
                   dome.Dispose()
               End Sub)
        Assert.Equal("True,False,3,4,False", filled)
    End Sub

    <Fact>
    Public Sub ConnectNeedsTheControllerShowsTheTrayWindowAndDisconnectReleasesIt()
        Ui.Run(Sub()
                   Dim dome As IDomeV2 = Connected()
                   ' No Plug came before, so the controller is missing: connecting shows one
                   ' message and leaves Connected False.
                   Assert.Equal({"No FensaNix Controller Detected."}, Shown)
                   Assert.False(dome.Connected)

                   Plug()
                   dome.Connected = True
                   Assert.True(dome.Connected)
                   ' The tray window is the driver's msgwnd field, of type message, held here so
                   ' it can be checked after disconnecting.
                   Dim window As message = Part(Of message)(dome, "msgwnd")
                   Assert.True(window.Visible)
                   dome.Connected = False
                   Assert.False(dome.Connected)
                   Assert.True(window.IsDisposed)
                   ' Disconnecting disposes the window and zeroes both of its pipe handles.
                   Assert.Equal({IntPtr.Zero, IntPtr.Zero}, {window._OBS_OUT_PIPE, window._OBS_IN_PIPE})

                   dome.Connected = True
                   Assert.True(dome.Connected)

                   ' Pulled out, the controller answers no poll: the driver reads disconnected, and connects again once it is back.
                   SetState("attached", "0")
                   Pump(2.5)
                   Assert.False(dome.Connected)
                   SetState("attached", "1")
                   Pump(0.5)
                   dome.Connected = True
                   Assert.True(dome.Connected)
                   Leave(dome)
               End Sub)
    End Sub

    <Fact>
    Public Sub ShutterStatusReadsTheControllerAndIsMovingWhileTheRoofMoves()
        Ui.Run(Sub()
                   Plug(roof:="open")
                   Dim dome As IDomeV2 = Connected()
                   Dim window As message = Part(Of message)(dome, "msgwnd")
                   Assert.Equal(ShutterState.shutterOpen, dome.ShutterStatus)
                   Assert.Equal(Color.Green, Part(Of Label)(window, "lblOpen").BackColor)
                   SetState("roof", "closed")
                   ' No pumping between the change and the read, so ShutterStatus must read the
                   ' controller at the call itself rather than wait for the tray window's next
                   ' poll.
                   Assert.Equal(ShutterState.shutterClosed, dome.ShutterStatus)
                   Assert.Equal(Color.Green, Part(Of Label)(window, "LblClose").BackColor)

                   ' Starts at shutterClosed so the assert below fails unless the watcher really
                   ' read shutterMoving.
                   Dim during As ShutterState = ShutterState.shutterClosed
                   Dim watcher As New Thread(Sub()
                                                 ' Spins until the driver's inprogress flag is set
                                                 ' inside OpenShutter on the test's own thread; the
                                                 ' status is then read from the watcher's thread
                                                 ' while the roof is still moving.
                                                 While Not Part(Of Boolean)(dome, "inprogress")
                                                     Thread.Sleep(1)
                                                 End While
                                                 during = dome.ShutterStatus
                                             End Sub)
                   watcher.Start()
                   dome.OpenShutter()
                   ' OpenShutter returns only after the move, so the watcher has its reading by
                   ' now and the status read after it is open again.
                   watcher.Join()
                   Assert.Equal(ShutterState.shutterMoving, during)
                   Assert.Equal(ShutterState.shutterOpen, dome.ShutterStatus)
                   Leave(dome)
               End Sub)
    End Sub

    <Fact>
    Public Sub OpenShutterChecksTheSafetyInputsThenOpensAndRaisesThePier()
        Ui.Run(Sub()
                   ' Inputs are one character each: with Safe1 set the first must read 1, so 0100
                   ' refuses the open and 1000 below lets the roof open.
                   Plug(inputs:="0100")
                   Dim dome As IDomeV2 = Connected("Safe1=True", "RaisePier=True", "RaisePierSecs=1")
                   Assert.Throws(Of InvalidOperationException)(Sub() dome.OpenShutter())
                   Assert.Equal("closed", State("roof"))
                   ' A controller that does not answer the sensor query refuses the open too.
                   SetState("attached", "0")
                   Assert.Throws(Of InvalidOperationException)(Sub() dome.OpenShutter())
                   SetState("attached", "1")

                   SetState("inputs", "1000")
                   ' RaisePier with RaisePierSecs=1 holds the first relay on for about a second
                   ' during the open, sampled as 100; all relays are off once OpenShutter returns.
                   Dim seen As List(Of String) = Relays(AddressOf dome.OpenShutter)
                   Assert.Equal("open", State("roof"))
                   Assert.Contains("100", seen)
                   Assert.Equal("000", State("relays"))
                   Leave(dome)
               End Sub)
    End Sub

    <Fact>
    Public Sub CloseShutterLowersThePierChecksTheSafetyInputsAndCloses()
        Ui.Run(Sub()
                   ' Safe2 ties to the second input: 0001 refuses the close, while 0100 below
                   ' allows it.
                   Plug(roof:="open", inputs:="0001")
                   Dim dome As IDomeV2 = Connected("Safe2=True")
                   Assert.Equal(ShutterState.shutterOpen, dome.ShutterStatus)
                   Assert.Throws(Of InvalidOperationException)(Sub() dome.CloseShutter())
                   Assert.Equal("open", State("roof"))

                   SetState("inputs", "0100")
                   ' Written after the driver was created, so the 010 sample needs CloseShutter to
                   ' take LowerPier and its time from the profile when it runs.
                   Stored.WriteValue(Driver, "LowerPier", "True")
                   Stored.WriteValue(Driver, "LowerPierSecs", "1")
                   Dim seen As List(Of String) = Relays(AddressOf dome.CloseShutter)
                   Assert.Equal("closed", State("roof"))
                   ' 010 is the second relay, the one that lowers the pier, on during the close.
                   Assert.Contains("010", seen)
                   Assert.Equal("000", State("relays"))
                   Leave(dome)
               End Sub)
    End Sub

    <Fact>
    Public Sub DriverReportsItselfAndRefusesWhatItDoesNotImplement()
        Ui.Run(Sub()
                   Dim dome As IDomeV2 = Created()
                   Assert.Equal("ValdaniaRoof", dome.Name)
                   Assert.Equal("ValdaniaRoof - ASCOM Driver", dome.Description)
                   ' DriverInfo is the Description, then ". Version: " and a major.minor number
                   ' such as 1.0.
                   Assert.Matches("^ValdaniaRoof - ASCOM Driver\. Version: \d+\.\d+$", dome.DriverInfo)
                   Assert.Matches("^\d+\.\d+$", dome.DriverVersion)
                   Assert.Equal(2S, dome.InterfaceVersion)
                   ' Of the eight capability flags only CanSetShutter is True.
                   Assert.Equal({False, False, False, False, False, True, False, False},
                                {dome.CanFindHome, dome.CanPark, dome.CanSetAltitude, dome.CanSetAzimuth, dome.CanSetPark, dome.CanSetShutter, dome.CanSlave, dome.CanSyncAzimuth})
                   Assert.Empty(dome.SupportedActions)
                   Assert.False(dome.Slewing)
                   ' Reading Slaved gives False, while setting it throws, as checked below.
                   Assert.False(dome.Slaved)
                   ' AbortSlew returns without throwing.
                   dome.AbortSlew()

                   ' Action throws ActionNotImplementedException here with the driver not
                   ' connected.
                   Assert.Throws(Of ActionNotImplementedException)(Function() dome.Action("Lights", ""))
                   For Each method As Action In {AddressOf dome.FindHome, AddressOf dome.Park, AddressOf dome.SetPark,
                                                 Sub() dome.SlewToAltitude(10), Sub() dome.SlewToAzimuth(10), Sub() dome.SyncToAzimuth(10)}
                       Assert.Throws(Of MethodNotImplementedException)(method)
                   Next
                   ' Each getter is read inside a Sub, its ToString discarding the value, so that
                   ' the read can be passed as an Action.
                   For Each [property] As Action In {Sub() dome.Altitude.ToString(), Sub() dome.AtHome.ToString(), Sub() dome.AtPark.ToString(),
                                                     Sub() dome.Azimuth.ToString(), Sub() dome.Slaved = True}
                       Assert.Throws(Of PropertyNotImplementedException)([property])
                   Next
                   ' The driver is not connected in this test, so these show only the refusal for
                   ' want of a connection.
                   For Each command As Action In {Sub() dome.CommandBlind("X"), Sub() dome.CommandBool("X"), Sub() dome.CommandString("X")}
                       Assert.Throws(Of NotConnectedException)(command)
                   Next
                   dome.Dispose()
               End Sub)
    End Sub

    <Fact>
    Public Sub TrayWindowPollsTheRoofIntoItsLampsAndDomeStateAndHidesWhenClosed()
        Ui.Run(Sub()
                   Plug(roof:="open")
                   Dim dome As IDomeV2 = Connected()
                   Dim window As message = Part(Of message)(dome, "msgwnd")
                   ' The lamps change on the window's own poll, not on a call into the driver, so
                   ' the test waits for them instead of reading them at once.
                   WaitFor(Function() Part(Of Label)(window, "lblOpen").BackColor = Color.Green)
                   ' The DomeState text is not assumed; the test only needs the poll to change it
                   ' after the roof closes.
                   Dim opened As String = Stored.GetValue(Driver, "DomeState")
                   SetState("roof", "closed")
                   WaitFor(Function() Part(Of Label)(window, "LblClose").BackColor = Color.Green AndAlso Stored.GetValue(Driver, "DomeState") <> opened)

                   ' Closing the tray window hides it without disposing it, and its tsmOpen menu
                   ' item shows it again.
                   window.Close()
                   Assert.False(window.Visible)
                   Assert.False(window.IsDisposed)
                   Part(Of ToolStripMenuItem)(window, "tsmOpen").PerformClick()
                   Assert.True(window.Visible)
                   Leave(dome)
               End Sub)
    End Sub

    <Fact>
    Public Sub TraceLogsTheDriversCallsOnlyWhenItIsOn()
        ' The file the driver's TraceLogger appends to while tracing is on.
        Dim log As String = Path.Combine(Ui.ProfileFolder, "Logs", "FensaNix.log")
        Ui.Run(Sub()
                   Assert.Equal("ValdaniaRoof", Created("Trace Level=False").Name)
                   ' With Trace Level False, reading Name leaves no log file behind.
                   Assert.False(File.Exists(log))
                   Assert.Equal("ValdaniaRoof", Created("Trace Level=True").Name)
                   ' With it True the call is logged as member, access and answer, here Name Get
                   ' followed by the name.
                   Assert.Contains("Name Get ValdaniaRoof", File.ReadAllText(log))
               End Sub)
    End Sub

End Class
