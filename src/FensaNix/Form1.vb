' Runs a Windows Forms control panel for a roof and pier controller attached as a USB HID device,
' alongside an ASCOM telescope and an ASCOM profile value for weather. Commands go out as 8-byte
' reports: fillbuffer puts a command byte and up to four arguments in BufferOut, AHid_Write sends
' it on the OUT pipe, and emptybuffer clears it again. Replies arrive as window messages that
' WndProc routes to Dlg_OnDataReceived, which sets shared fields such as roofstate, safeopen,
' movecounter and sw1 to sw4 according to the reply's first byte. Long operations send a command
' and then spin on Application.DoEvents until one of those fields changes, while tmrPoll keeps
' polling roof and switch state and redraws the labels. AHid_Init runs on WM_CREATE, and
' btn_Connect_Click must register both pipes before any command is written.
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.IO


Namespace FensaNix
Public Class Form1

    ''' <summary>
    ''' Standard Windows message ids. On WM_CREATE, WndProc initialises AHid with the form's handle.
    ''' On WM_DEVICECHANGE, it lets AHid decide whether either pipe's device arrived or left.
    ''' </summary>
    Private Const WM_CREATE = 1
    Private Const WM_DEVICECHANGE = &H219

    ''' <summary>
    ''' Message id that WndProc routes to Dlg_OnDataReceived. The report type constants set each
    ''' pipe's direction in AHid_Register: the OUT pipe is registered with type 1 and the IN pipe
    ''' with type 0.
    ''' </summary>
    Private Const AHID_DATARECEIVED = &H465
    Private Const AHID_REP_TYPE_INT_IN = 0
    Private Const AHID_REP_TYPE_INT_OUT = 1
    Private Const AHID_REP_TYPE_FEATURE = 2


    ''' <summary>
    ''' AHid result codes. AHid_Find succeeding returns AHID_OK.
    ''' </summary>
    Private Const AHID_OK = 0
    ''' <summary>
    ''' Dlg_OnDeviceChange maps the DEVICE_ATTACHED and DEVICE_REMOVED results of AHid_Attached onto
    ''' _attached1 and _attached2. Reads and finds are tested against AHID_OK.
    ''' </summary>
    Private Const AHID_DEVICE_ATTACHED = 1
    Private Const AHID_DEVICE_REMOVED = 2
    Private Const AHID_NOT_LISTED = 3
    Private Const AHID_IO_ERROR = 4
    Private Const AHID_NOT_INITIALIZED = 5
    Private Const AHID_LICENSE_ERROR = 6
    Private Const AHID_OTHER_ERROR = 7
    Private Const AHID_WRONG_PARAMETER = 8

    ''' <summary>
    ''' Both pipes are registered with this same vendor and product id pair, so the IN and OUT pipes
    ''' reach one controller.
    ''' </summary>
    Private Const VendorID As Long = &H4D8
    Private Const ProductID As Long = &HF53B
    ''' <summary>
    ''' Profile key under the Dome device type. btnSet_Click stores the four switch settings under
    ''' it.
    ''' </summary>
    Private Const driverid As String = "ASCOM.FensaNix.Dome"


    ''' <summary>
    ''' Declared apart from the DllImport functions so that LoadAHidDll can load AHid.dll by full
    ''' path from a folder chosen at run time.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" _
     (ByVal lpLibFileName As String) As IntPtr
    ''' <summary>
    ''' Every AHid entry point is declared with the C calling convention. AHid_Init takes the window
    ''' handle that WndProc receives and the license key as a byte array.
    ''' </summary>
    <DllImport("AHid.dll", EntryPoint:="AHid_Init", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Init(ByVal Wnd As IntPtr, ByVal Parm1 As Byte()) As Integer
    End Function
    ''' <summary>
    ''' Intf is ByRef. AHid_Register writes the pipe handle into it, and every later Write, Read,
    ''' Find, Attached or Deregister call for that pipe passes that handle.
    ''' </summary>
    <DllImport("AHid.dll", EntryPoint:="AHid_Register", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Register(ByRef Intf As IntPtr, ByVal Vid As UInt32, ByVal Pid As UInt32, ByVal Mi As Integer, ByVal ReportID As Byte, ByVal ReportSize As Byte, ByVal ReportType As Byte) As Integer
    End Function
    ''' <summary>
    ''' Called on disconnect, on device removal, and when AHid_Find fails. The caller then sets the
    ''' handle field back to 0.
    ''' </summary>
    <DllImport("AHid.dll", EntryPoint:="AHid_Deregister", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Deregister(ByVal Intf As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' BytesToWrite is _repSize1 (8) in every call in this form. BytesWritten receives the count
    ''' reported by the library, and the return code lands in _write1.
    ''' </summary>
    <DllImport("AHid.dll", EntryPoint:="AHid_Write", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Write(ByVal Intf As IntPtr, ByVal Buffer() As Byte, ByVal BytesToWrite As UInteger, ByRef BytesWritten As UInteger) As Integer
    End Function

    ''' <summary>
    ''' Only Dlg_OnDataReceived calls this, after an AHID_DATARECEIVED message, with _repSize2 as
    ''' the count.
    ''' </summary>
    <DllImport("AHid.dll", EntryPoint:="AHid_Read", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Read(ByVal Intf As IntPtr, ByVal Buffer() As Byte, ByVal BytesToRead As UInteger, ByRef BytesRead As UInteger) As Integer
    End Function
    <DllImport("AHid.dll", EntryPoint:="AHid_Request", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Request(ByVal Intf As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Takes the WParam and LParam of a WM_DEVICECHANGE message and reports whether the event
    ''' concerns the given pipe's device.
    ''' </summary>
    <DllImport("AHid.dll", EntryPoint:="AHid_Attached", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Attached(ByVal Intf As IntPtr, ByVal Wparam As IntPtr, ByVal Lparam As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Returns AHID_OK when a device matching the registered pipe is present. btn_Connect_Click
    ''' uses the result to decide whether the pipe stays registered.
    ''' </summary>
    <DllImport("AHid.dll", EntryPoint:="AHid_Find", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Find(ByVal Intf As IntPtr) As Integer
    End Function
    <DllImport("AHid.dll", EntryPoint:="AHid_Info", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Info() As Integer
    End Function

    ''' <summary>
    ''' OUT pipe state: the handle from AHid_Register (reset to 0 on disconnect), the ids and size
    ''' used to register it, and the last AHid results. Every command write goes through
    ''' _OBS_OUT_PIPE.
    ''' </summary>
    Public _OBS_OUT_PIPE As IntPtr
    Public _vid1 As UInt32
    Public _pid1 As UInt32
    Public _repSize1 As Byte
    Public _repID1 As Byte
    Public _register1 As Integer
    Public _deregister1 As Integer
    Public _write1 As Integer


    ''' <summary>
    ''' UpdateControls reads _connected1 together with _connected2 to choose the Connect button
    ''' text.
    ''' </summary>
    Public _connected1 As Boolean
    Public _attached1 As Boolean
    Public _outputCount1 As Integer


    ''' <summary>
    ''' IN pipe state, set up the same way as the OUT group. _inputCount2 counts the reports read
    ''' successfully.
    ''' </summary>
    Public _OBS_IN_PIPE As IntPtr
    Public _vid2 As UInt32
    Public _pid2 As UInt32
    Public _repSize2 As Byte
    Public _repID2 As Byte
    Public _register2 As Integer
    Public _deregister2 As Integer
    Public _read2 As Integer
    Public _connected2 As Boolean
    Public _attached2 As Boolean
    Public _inputCount2 As Integer


    ''' <summary>
    ''' Ten-byte outgoing buffer shared by every command. Only bytes 0 to 4 are ever assigned, so
    ''' the remaining bytes keep their initial zero, and each write sends the first 8 bytes.
    ''' </summary>
    Private BufferOut(9) As Byte
    ''' <summary>
    ''' Becomes True only after both pipes were found. btn_Connect_Click uses it to choose between
    ''' connecting and disconnecting.
    ''' </summary>
    Dim isconnected As Boolean = False
    ''' <summary>
    ''' Copy of the last report read. Dlg_OnDataReceived branches on its first byte.
    ''' </summary>
    Private BufferIn(9) As Byte
    Dim AppName As String = "FensaNix v1.31"
    ''' <summary>
    ''' Set to False when the position checks are overridden. btn_Raise_Click then asks for
    ''' confirmation and sends &amp;H52 or &amp;H5C instead of &amp;H50 or &amp;H5A.
    ''' </summary>
    Dim limitchecks As Boolean = True
    ''' <summary>
    ''' Set inside the move wait loops and cleared when a move finishes. While it is True the
    ''' percentage text is not updated.
    ''' </summary>
    Dim aborting As Boolean = False
    ''' <summary>
    ''' Current and previous weather readings. btn_Connect_Click sets both to True, so the first
    ''' unsafe reading after connecting counts as a change from safe to unsafe.
    ''' </summary>
    Dim weatherstate As Boolean
    Dim lastweatherstate As Boolean
    ''' <summary>
    ''' Reads the IsSafe value that the safety monitor driver named by WeatherID keeps in the ASCOM
    ''' profile. Form1_Load sets its device type.
    ''' </summary>
    Dim weatherp As New ASCOM.Utilities.Profile
    Dim WeatherID As String = "ASCOM.ValdaniaWeatherDeluxe.SafetyMonitor"
    ''' <summary>
    ''' Telescope driver. btnConnect_Click creates it from the saved chooser id and sets it back to
    ''' Nothing on disconnect. Startup, shutdown, park and tmrPark all test it for Nothing first.
    ''' </summary>
    Dim myscope As ASCOM.DriverAccess.Telescope
    Dim alarmactive As Boolean = False
    ''' <summary>
    ''' pierseconds is the tick count the pier timers wait for. secondcount is one counter shared by
    ''' tmrPier and tmrPierDown, and each timer sets it back to 0 when it stops.
    ''' </summary>
    Dim pierseconds As Integer
    Dim secondcount As Integer = 0
    ''' <summary>
    ''' Wait flag for the pier loops in btnStartup_Click and btnShutdown_Click, which spin while it
    ''' is True.
    ''' </summary>
    Dim piermoving As Boolean = False
    ''' <summary>
    ''' On/off state of the relay toggled by btn12v_Click.
    ''' </summary>
    Dim r5state As Boolean = False
    ''' <summary>
    ''' Latch that makes a weather change from safe to unsafe run the shutdown only once, until the
    ''' weather reads safe again.
    ''' </summary>
    Dim weathershutdown As Boolean = False
    Dim logfile As String = "c:\obslog\obslog.txt"
    ''' <summary>
    ''' When True, events and exceptions are appended to logfile. Each write opens the file and
    ''' closes it again.
    ''' </summary>
    Dim loggingenabled = False
    ''' <summary>
    ''' 0 = waiting for a reply, 1 = closed, 2 = opened, 3 = neither limit reported, matching the
    ''' labels in tmrPoll_Tick.
    ''' </summary>
    Dim roofstate As Integer
    ''' <summary>
    ''' safeopen is 0 while btn_Raise_Click waits for a move to end. Move replies and &amp;H62
    ''' replies make it nonzero, which ends that wait.
    ''' </summary>
    Dim safeopen As Integer
    Dim nosafeopen As Integer
    Dim finishmove As Integer
    ''' <summary>
    ''' True between an &amp;H4B reply and an &amp;H4C reply. While it is set, tmrPoll_Tick stops
    ''' the poll timer.
    ''' </summary>
    Dim manualmove As Boolean = False
    ''' <summary>
    ''' Counts &amp;H41 progress replies during a move. The final count is stored in txtCounterOpen
    ''' or txtCounterClose.
    ''' </summary>
    Dim movecounter As Integer = 0
    ''' <summary>
    ''' Live switch states from the last &amp;H48 reply. tmrPoll_Tick shows them on lS1 to lS4, and
    ''' safetyswitches compares sw1 and sw2 with chkSafe1 and chkSafe2.
    ''' </summary>
    Dim sw1 As Boolean
    Dim sw2 As Boolean
    Dim sw3 As Boolean
    Dim sw4 As Boolean
    ''' <summary>
    ''' Set by an &amp;H48 reply. safetyswitches clears it and then spins until it turns True again.
    ''' </summary>
    Dim safetyswitchcheck As Boolean


    ''' <summary>
    ''' Loads the copy of AHid.dll that matches the process bitness, so the DllImport declarations
    ''' resolve to it.
    ''' </summary>
    Private Sub LoadAHidDll()

        ' For example, a 64-bit process loads StartupPath\x64\AHid.dll and a 32-bit process loads
        ' StartupPath\x86\AHid.dll.
        Dim dllPath As String = Path.Combine(Application.StartupPath, If(Environment.Is64BitProcess, "x64\", "x86\"), "AHid.dll")
        Dim handle As IntPtr = LoadLibrary(dllPath)

        ' LoadLibrary returns a null handle on failure. The parameterless Win32Exception takes the
        ' last Windows error code, and Dlg_OnCreate turns it into a message box and an exit.
        If handle = IntPtr.Zero Then
            Throw New Win32Exception()
        End If

    End Sub

    ''' <summary>
    ''' Runs once, when the form's window is created, so AHid_Init gets the handle of the window
    ''' whose WndProc handles the data and device messages.
    ''' </summary>
    Protected Sub Dlg_OnCreate(ByRef m As Message)

        Dim licenseKey As Byte() = Encoding.ASCII.GetBytes("YOUR_AHID_LICENSE_KEY")

        ' The DLL is loaded before the first AHid_* call, so the DllImport entries bind to this
        ' bitness-matched copy. A load failure is caught below.
        Try
            LoadAHidDll()
            AHid_Init(m.HWnd, licenseKey)
        Catch ex As Exception
            MessageBox.Show("An important application component could not be found!", "Error!", MessageBoxButtons.OK)
            ' Application.Exit does not end this method, so UpdateControls below still runs before
            ' the forms close.
            Application.Exit()
        End Try

        UpdateControls()

    End Sub

    ''' <summary>
    ''' Checks the same device-change message against each pipe in turn and updates that pipe's
    ''' attached flag.
    ''' </summary>
    Protected Sub Dlg_OnDeviceChange(ByRef m As Message)

        Dim outState As Integer = AHid_Attached(_OBS_OUT_PIPE, m.WParam, m.LParam)

        If outState = AHID_DEVICE_ATTACHED Then
            _attached1 = True
        ElseIf outState = AHID_DEVICE_REMOVED Then
            _attached1 = False
            ' If either pipe's device is removed, accesscontrol deregisters both pipes and
            ' disables the controls, so the user has to press Connect again.
            accesscontrol()
        End If

        Dim inState As Integer = AHid_Attached(_OBS_IN_PIPE, m.WParam, m.LParam)

        If inState = AHID_DEVICE_ATTACHED Then
            _attached2 = True
        ElseIf inState = AHID_DEVICE_REMOVED Then
            _attached2 = False
            accesscontrol()
        End If

        ' After a removal the connected flags are cleared, so the button reads "Connect".
        UpdateControls()

    End Sub

    ''' <summary>
    ''' Reads one report from the IN pipe and updates form state according to its first byte. The
    ''' move, startup, shutdown and switch-check routines wait on the fields it sets, so it has to
    ''' run through the message loop while they spin.
    ''' </summary>
    Protected Sub Dlg_OnDataReceived(ByRef m As Message)

        ' Nine-byte local buffer. With _repSize2 at 8, the copy loop fills BufferIn(0) to
        ' BufferIn(7).
        Dim buffer(8) As Byte
        Dim bytesRead As UInt32
        Dim result As Integer = AHid_Read(_OBS_IN_PIPE, buffer, _repSize2, bytesRead)

        ' A failed read leaves BufferIn and every state field as they were.
        If result = AHID_OK Then

            For i As Integer = 0 To _repSize2 - 1
                BufferIn(i) = buffer(i)
            Next

            ' Counts only reads that returned AHID_OK.
            _inputCount2 += 1

            ' The &H44 reply answers the request sent on connect. Bytes 1 to 4 tick chkSafe1 to
            ' chkSafe4, the same order btnSet_Click uses when it sends the boxes back with &H45.
            If BufferIn(0) = &H44 Then
                If BufferIn(1) = 1 Then
                    chkSafe1.Checked = True
                Else
                    chkSafe1.Checked = False
                End If

                If BufferIn(2) = 1 Then
                    chkSafe2.Checked = True
                Else
                    chkSafe2.Checked = False
                End If

                If BufferIn(3) = 1 Then
                    chkSafe3.Checked = True
                Else
                    chkSafe3.Checked = False
                End If

                If BufferIn(4) = 1 Then
                    chkSafe4.Checked = True
                Else
                    chkSafe4.Checked = False
                End If
            End If

            ' The &H46 reply answers btn_Raise_Click. For example, byte 1 = 1 gives 1 (closed);
            ' byte 1 = 0 with byte 4 = 1 gives 2 (open); both 0 first gives 2 and then 3.
            If BufferIn(0) = &H46 Then
                If BufferIn(1) = 1 Then
                    roofstate = 1
                Else
                    roofstate = 2
                End If

                ' Both limit bytes zero means neither end is reported. roofstate 3 makes
                ' btn_Raise_Click return without moving.
                If BufferIn(1) = 0 And BufferIn(4) = 0 Then
                    roofstate = 3
                    MsgBox("Roof is not open or closed", MsgBoxStyle.OkOnly, AppName)
                    tmrPoll.Start()
                End If
            End If

            ' The &H47 reply answers tmrPoll's poll. Byte 1 = 1 gives closed and byte 4 = 1 gives
            ' opened. If both are 1, the later test wins and the state is 2. If neither matches,
            ' roofstate is left unchanged.
            If BufferIn(0) = &H47 Then
                If BufferIn(1) = 1 Then
                    roofstate = 1
                End If

                If BufferIn(4) = 1 Then
                    roofstate = 2
                End If

                If BufferIn(1) = 0 And BufferIn(4) = 0 Then
                    roofstate = 3
                End If
            End If

            ' Either branch makes safeopen nonzero, so an &H62 reply also ends a move wait in
            ' btn_Raise_Click.
            If BufferIn(0) = &H62 Then
                If BufferIn(1) = &H62 Then
                    safeopen = 1
                Else
                    safeopen = 2
                End If
            End If

            ' The &H48 reply carries the four live switch states as bytes 1 to 4, where 1 means
            ' True. Setting safetyswitchcheck releases the wait in safetyswitches.
            If BufferIn(0) = &H48 Then
                If BufferIn(1) = 1 Then
                    sw1 = True
                Else
                    sw1 = False
                End If

                If BufferIn(2) = 1 Then
                    sw2 = True
                Else
                    sw2 = False
                End If

                If BufferIn(3) = 1 Then
                    sw3 = True
                Else
                    sw3 = False
                End If

                If BufferIn(4) = 1 Then
                    sw4 = True
                Else
                    sw4 = False
                End If

                safetyswitchcheck = True
            End If

            ' Replies to move commands: subcode &H41 adds one progress pulse, and &H25/&H26 or
            ' &H5F end the wait in btn_Raise_Click.
            If BufferIn(0) = &H50 Or BufferIn(0) = &H5A Or BufferIn(0) = &H52 Or BufferIn(0) = &H5C Then
                ' When the move routine sees &H5F, it switches to "Abort" text.
                If BufferIn(1) = &H5F Then
                    safeopen = &H5F
                End If

                If BufferIn(1) = &H41 Then
                    ' Each &H41 reply is one progress pulse. btn_Raise_Click divides the count by
                    ' the pulse total stored after the previous move in the same direction.
                    movecounter += 1
                End If

                If BufferIn(1) = &H25 Or BufferIn(1) = &H26 Then
                    safeopen = 1
                End If
            End If

            ' &H4B starts a manual move. tmrPoll_Tick stops the poll timer on its next tick while
            ' manualmove is True.
            If buffer(0) = &H4B Then
                manualmove = True
            End If

            ' The end of a manual move (&H4C) starts the polling again.
            If buffer(0) = &H4C Then
                manualmove = False
                tmrPoll.Start()
            End If

            ' The firmware version is appended to the title. For example, bytes 1, 3 and 0 add "
            ' Firware Rev: 1.3.0", and each further &H64 reply appends it again.
            If BufferIn(0) = &H64 Then
                Me.Text = Text & " Firware Rev: " & CStr(BufferIn(1)) & "." & CStr(BufferIn(2)) & "." & CStr(BufferIn(3))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Every message still reaches MyBase.WndProc after the AHid handlers, so Windows Forms
    ''' processing of WM_CREATE and the other messages is kept.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)

        If m.Msg = WM_CREATE Then
            Dlg_OnCreate(m)
        End If

        If m.Msg = WM_DEVICECHANGE Then
            Dlg_OnDeviceChange(m)
        End If

        If m.Msg = AHID_DATARECEIVED Then
            Dlg_OnDataReceived(m)
        End If

        MyBase.WndProc(m)

    End Sub

    ''' <summary>
    ''' Shows "Connected" only when both pipes are connected.
    ''' </summary>
    Protected Sub UpdateControls()

        If _connected1 And _connected2 Then
            btn_Connect.Text = "Connected"
        Else
            btn_Connect.Text = "Connect"
        End If

    End Sub


    ''' <summary>
    ''' Drops the telescope reference when the form is disposed.
    ''' </summary>
    Private Sub Form1_Disposed(sender As System.Object, e As System.EventArgs) Handles Me.Disposed

        myscope = Nothing

    End Sub

    ''' <summary>
    ''' Controls stay disabled until btn_Connect_Click finds the controller. The pulse count boxes
    ''' are hidden, since they only store the counts used for the progress percentage.
    ''' </summary>
    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        disablecontrols()
        txtCounterClose.Visible = False
        txtCounterOpen.Visible = False

        ' Makes weatherp read values from the SafetyMonitor section of the ASCOM profile.
        weatherp.DeviceType = "SafetyMonitor"

        sw1 = False
        sw2 = False
        sw3 = False
        sw4 = False


    End Sub


    ''' <summary>
    ''' Connects or disconnects the controller. Connecting registers the OUT and IN pipes, keeps
    ''' them only if AHid_Find sees the device, asks for the stored settings and starts polling.
    ''' Disconnecting stops the timers and deregisters both pipes.
    ''' </summary>
    Private Sub btn_Connect_Click(sender As System.Object, e As System.EventArgs) Handles btn_Connect.Click
        weatherstate = True
        lastweatherstate = True

        Dim written As UInt32


        If Not isconnected Then


            ' The OUT pipe is registered with interface -1, report id 0 and report size 8. The
            ' size matches the 8 bytes each AHid_Write sends.
            _outputCount1 = 0
            _vid1 = VendorID
            _pid1 = ProductID
            _repID1 = 0
            _repSize1 = 8
            'Register Pipe
            _register1 = AHid_Register(_OBS_OUT_PIPE, _vid1, _pid1, -1, _repID1, _repSize1, AHID_REP_TYPE_INT_OUT)

            '-----------------------------------------------------------------------------
            If AHid_Find(_OBS_OUT_PIPE) = AHID_OK Then
                ' _attached1 is set here, and device-change messages update it later.
                _connected1 = True
                _attached1 = True
            Else
                _connected1 = False
                _attached1 = False
                ' A pipe whose device is not found is deregistered and its handle set back to 0,
                ' the same reset used on disconnect.
                AHid_Deregister(_OBS_OUT_PIPE)
                _OBS_OUT_PIPE = 0
            End If

            ' The IN pipe is set up the same way, with the input report type. Its 8-byte size is
            ' the count Dlg_OnDataReceived reads.
            _inputCount2 = 0
            _vid2 = VendorID
            _pid2 = ProductID
            _repID2 = 0
            _repSize2 = 8
            'Register Pipe
            _register2 = AHid_Register(_OBS_IN_PIPE, _vid2, _pid2, -1, _repID2, _repSize2, AHID_REP_TYPE_INT_IN)

            '-----------------------------------------------------------------------------
            If AHid_Find(_OBS_IN_PIPE) = AHID_OK Then
                _connected2 = True
                _attached2 = True
            Else
                _connected2 = False
                _attached2 = False
                AHid_Deregister(_OBS_IN_PIPE)
                _OBS_IN_PIPE = 0
            End If


            ' Both pipes are needed, because commands go out on one and replies come in on the
            ' other.
            If _connected1 = False Or _connected2 = False Then
                MessageBox.Show("No FensaNix Controller Detected.", AppName, MessageBoxButtons.OK)
                isconnected = False
                Exit Sub
            End If

            btn_Connect.Text = "Connected"
            isconnected = True
            enablecontrols()

            ' Asks for the controller's stored settings. The &H44 reply fills chkSafe1 to chkSafe4
            ' through Dlg_OnDataReceived.
            fillbuffer(&H44, 0, 0, 0, 0)
            _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
            emptybuffer()
            ' Sleep does not pump messages, so the &H44 reply is handled only after this click
            ' handler returns.
            System.Threading.Thread.Sleep(100)

            ' tmrPoll polls roof and switch state. tmrPark refreshes the telescope park labels.
            tmrPoll.Enabled = True
            tmrPoll.Start()
            tmrPark.Start()

        Else

            ' The timers are stopped before the pipes are deregistered, so no later tick writes to
            ' a zeroed handle.
            btn_Connect.Text = "Connect Scope"
            isconnected = False
            tmrPoll.Stop()
            tmrPark.Stop()
            disablecontrols()


            'Deregister Pipe
            _connected2 = False
            ' The IN pipe is released before the OUT pipe, the same order accesscontrol uses.
            _attached2 = False
            AHid_Deregister(_OBS_IN_PIPE)

            _OBS_IN_PIPE = 0

            'Deregister Pipe
            _connected1 = False
            _attached1 = False
            AHid_Deregister(_OBS_OUT_PIPE)

            _OBS_OUT_PIPE = 0

        End If

    End Sub

    ''' <summary>
    ''' Puts a command byte and four argument bytes at the front of BufferOut. Callers then write
    ''' with AHid_Write and clear with emptybuffer, and every command in this form follows that
    ''' sequence. The return value is always True.
    ''' </summary>
    Private Function fillbuffer(ByVal b1 As Byte, ByVal b2 As Byte, ByVal b3 As Byte, ByVal b4 As Byte, ByVal b5 As Byte) As Boolean

        BufferOut(0) = b1
        BufferOut(1) = b2
        BufferOut(2) = b3
        BufferOut(3) = b4
        BufferOut(4) = b5

        fillbuffer = True
    End Function

    ''' <summary>
    ''' Clears the same five bytes after each write, so the next command starts with zeros in any
    ''' argument it does not set.
    ''' </summary>
    Private Sub emptybuffer()

        BufferOut(0) = 0
        BufferOut(1) = 0
        BufferOut(2) = 0
        BufferOut(3) = 0
        BufferOut(4) = 0

    End Sub

    Private Sub btnExit_Click(sender As System.Object, e As System.EventArgs) Handles btnExit.Click
        Me.Close()

    End Sub



    ''' <summary>
    ''' Opens a closed roof or closes an open one. It asks the controller for the roof position with
    ''' &amp;H46, checks the safety switches, sends the direction command, and then pumps messages
    ''' until a move reply ends the wait. btnStartup_Click and btnShutdown_Click also call it,
    ''' passing their own sender.
    ''' </summary>
    Private Sub btn_Raise_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Raise.Click
        'Roof Open Sequence

        Dim roofdir As Byte
        Dim written As UInt32


        roofdir = &H50  'Default to open

        ' roofstate 0 marks the &H46 reply as pending. The reply sets it to 1, 2 or 3.
        roofstate = 0
        movecounter = 0

        fillbuffer(&H46, 0, 0, 0, 0)
        _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
        emptybuffer()

        System.Threading.Thread.Sleep(100)

        ' DoEvents is what lets Dlg_OnDataReceived run and set roofstate. There is no timeout, so
        ' the loop keeps waiting for as long as no &H46 reply arrives.
        While roofstate = 0

            Application.DoEvents()
        End While


        ' roofstate 3 means neither limit is reported. The reply handler has already shown a
        ' message and restarted polling.
        If roofstate = 3 Then
            Exit Sub
        End If


        ' roofstate 1 takes the open path. Anything else (2) takes the close path further down.
        If roofstate = 1 Then

            'Roof is closed


            If safetyswitches() = False Then
                MessageBox.Show("Safety switches are not in the safe position. Cannot continue this operation.", AppName, MessageBoxButtons.OKCancel)

                Exit Sub
            End If


            ' tmrPoll is stopped before the move so its &H47 and &H48 polls, which DoEvents would
            ' otherwise dispatch, do not interleave with the move commands.
            tmrPoll.Stop()

            ' With position checks off, the user must confirm, and the open command becomes &H52.
            ' Cancelling restarts polling and sends nothing.
            If limitchecks = False Then
                Dim result As DialogResult = MessageBox.Show("The roof is about to open with no position check.", AppName, MessageBoxButtons.OKCancel)
                If result = DialogResult.Cancel Then
                    tmrPoll.Start()
                    Exit Sub
                Else
                    roofdir = &H52
                End If
            End If

            ' sender is late-bound here. It is btn_Raise on a click, and the calling control's
            ' sender when btnStartup_Click or btnShutdown_Click runs this handler.
            sender.enabled = False
            lblClose.BackColor = Color.Orange
            lblOpen.BackColor = Color.Orange
            lblState.ForeColor = Color.Orange
            lblState.Text = "Moving"
            btn_Raise.Text = "Moving"
            Application.DoEvents()


            movecounter = 0
            ' &H32/5 and &H34/5 are the same pair that btn12v_Click sends, with lbl12v turned
            ' green and red. Here the relay is switched on before the move and off after it.
            If chkRelay5.Checked Then

                fillbuffer(&H32, &H5, 0, 0, 0)
                _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
                emptybuffer()
                lbl12v.BackColor = Color.DarkGreen
                Application.DoEvents()
                System.Threading.Thread.Sleep(100)
            End If


            ' The direction byte is &H50 normally, or &H52 when position checks are off.
            fillbuffer(roofdir, 0, 0, 0, 0)
            _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
            emptybuffer()


            ' Cleared right after the move command. Dlg_OnDataReceived ends the wait below by
            ' setting 1 on &H25 or &H26, &H5F on &H5F, or 1 or 2 on an &H62 reply.
            safeopen = 0

            While (safeopen = 0)

                If safeopen = &H5F Then
                    lblState.Text = "Abort"
                    aborting = True
                End If

                If Not aborting Then
                    ' Progress is measured against the count stored after the previous open. For
                    ' example, 30 pulses with txtCounterOpen at "60" gives 30/60*100 = 50, shown
                    ' as "Moving 50%".
                    lblState.Text = "Moving " + CStr(Int(movecounter / CInt(txtCounterOpen.Text) * 100)) + "%"
                End If

                Application.DoEvents()

            End While
            btn_Raise.Text = "Close"

            ' The pulse count of this open becomes the 100% mark for the next open.
            txtCounterOpen.Text = CStr(movecounter)

            If chkRelay5.Checked Then

                System.Threading.Thread.Sleep(1000)

                fillbuffer(&H34, &H5, 0, 0, 0)
                _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
                emptybuffer()
                lbl12v.BackColor = Color.DarkRed

                Application.DoEvents()
                System.Threading.Thread.Sleep(1000)

                sender.enabled = True
            End If

            sender.enabled = True

            ' Polling resumes, so on the next tick the labels change from Moving to the reported
            ' state.
            tmrPoll.Start()

            aborting = False

        Else
            'Roof is open.

            roofdir = &H5A

            ' The close path checks the same switches as the open path. Here the default direction
            ' is &H5A, and &H5C is sent when position checks are off.
            If safetyswitches() = False Then
                MessageBox.Show("Safety switches are not in the safe position. Cannot continue this operation.", AppName, MessageBoxButtons.OKCancel)

                Exit Sub
            End If


            tmrPoll.Stop()

            If limitchecks = False Then
                Dim result As DialogResult = MessageBox.Show("The roof is about to close with no position check.", AppName, MessageBoxButtons.OKCancel)
                If result = DialogResult.Cancel Then
                    tmrPoll.Start()
                    Exit Sub
                Else
                    roofdir = &H5C
                End If
            End If

            sender.enabled = False
            lblClose.BackColor = Color.Orange
            lblOpen.BackColor = Color.Orange
            lblState.ForeColor = Color.Orange
            lblState.Text = "Moving"
            btn_Raise.Text = "Moving"

            Application.DoEvents()

            ' On the close path the relay is switched on with a one-second pause before and after,
            ' and those pauses block the form.
            If chkRelay5.Checked Then

                System.Threading.Thread.Sleep(1000)

                fillbuffer(&H32, &H5, 0, 0, 0)
                _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
                emptybuffer()
                lbl12v.BackColor = Color.DarkGreen

                Application.DoEvents()
                System.Threading.Thread.Sleep(1000)

            End If



            fillbuffer(roofdir, 0, 0, 0, 0)
            _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)

            emptybuffer()

            safeopen = 0

            While (safeopen = 0)

                If safeopen = &H5F Then
                    lblState.Text = "Abort"
                    aborting = True
                End If

                If Not aborting Then
                    ' Same percentage calculation as the open path, measured against the pulse
                    ' count of the previous close.
                    lblState.Text = "Moving " + CStr(Int(movecounter / CInt(txtCounterClose.Text) * 100)) + "%"
                End If

                Application.DoEvents()

            End While

            btn_Raise.Text = "Open"

            ' Stored as the 100% mark for the next close.
            txtCounterClose.Text = CStr(movecounter)

            If chkRelay5.Checked Then

                System.Threading.Thread.Sleep(1000)

                fillbuffer(&H34, &H5, 0, 0, 0)
                _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
                emptybuffer()
                lbl12v.BackColor = Color.DarkRed
                Application.DoEvents()

                System.Threading.Thread.Sleep(1000)

            End If

            sender.enabled = True
            tmrPoll.Start()
            aborting = False


        End If

    End Sub


    ''' <summary>
    ''' Runs on each poll tick. It sends the &amp;H47 roof poll and the &amp;H48 switch poll,
    ''' redraws the roof and switch labels from the last replies, reads the weather flag, and checks
    ''' the alarm. Exceptions are logged only when logging is on; otherwise they are dropped.
    ''' </summary>
    Private Sub tmrPoll_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPoll.Tick

        Dim written As UInt32


        Try


            ' The &H47 reply updates roofstate through Dlg_OnDataReceived once the message loop
            ' runs, so the labels below show the previous reply's state.
            fillbuffer(&H47, 0, 0, 0, 0)
            _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
            emptybuffer()

            ' Polling stops while the controller reports a manual move (&H4B reply), until its end
            ' (&H4C) starts it again.
            If manualmove Then
                tmrPoll.Stop()
                Exit Sub
            End If


            ' roofstate 1 shows Closed and labels the button Open; roofstate 2 shows Opened and
            ' labels it Close; roofstate 3 shows Moving. Any other value leaves the labels as they
            ' are.
            If roofstate = 1 Then
                lblClose.BackColor = Color.DarkGreen
                lblOpen.BackColor = Color.DarkRed
                lblState.ForeColor = Color.DarkRed
                lblState.Text = "Closed"
                btn_Raise.Text = "Open"
            End If

            If roofstate = 2 Then
                lblClose.BackColor = Color.DarkRed
                lblOpen.BackColor = Color.DarkGreen
                lblState.ForeColor = Color.DarkGreen
                lblState.Text = "Opened"
                btn_Raise.Text = "Close"
            End If

            If roofstate = 3 Then
                lblClose.BackColor = Color.Orange
                lblOpen.BackColor = Color.Orange
                lblState.ForeColor = Color.Orange
                lblState.Text = "Moving"
                btn_Raise.Text = "In Transit"
            End If


            fillbuffer(&H48, 0, 0, 0, 0)
            _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
            emptybuffer()

            ' Sleep does not pump messages, so sw1 to sw4 below still hold the values from an
            ' earlier &H48 reply. The DoEvents at the end of the tick lets this poll's reply in.
            System.Threading.Thread.Sleep(50)

            If sw1 Then
                lS1.BackColor = Color.DarkGreen
            Else
                lS1.BackColor = Color.DarkRed
            End If

            If sw2 Then
                lS2.BackColor = Color.DarkGreen
            Else
                lS2.BackColor = Color.DarkRed
            End If


            If sw3 Then
                lS3.BackColor = Color.DarkGreen
            Else
                lS3.BackColor = Color.DarkRed
            End If


            If sw4 Then
                lS4.BackColor = Color.DarkGreen
            Else
                lS4.BackColor = Color.DarkRed
            End If


            ' The weather is read only when chkWeather is ticked; otherwise the label shows N/A.
            If chkWeather.Checked Then
                lastweatherstate = weatherstate
                ' A value that is not a Boolean reads as unsafe.
                Boolean.TryParse(weatherp.GetValue(WeatherID, "IsSafe"), weatherstate)

                If weatherstate Then
                    lblWeather.Text = "Safe"
                Else
                    lblWeather.Text = "Unsafe"
                End If

                ' Only a change from safe to unsafe triggers a shutdown, and only once. For
                ' example, the readings True, False, False run btnShutdown_Click once, and the
                ' latch then holds until a False-to-True change clears it.
                If lastweatherstate = True And weatherstate = False And weathershutdown = False Then
                    If chkShutdown.Checked = True Then
                        weathershutdown = True
                        btnShutdown_Click(sender, e)
                    End If
                End If

                If lastweatherstate = False And weatherstate = True And weathershutdown = True Then
                    weathershutdown = False
                End If

            Else
                lblWeather.Text = "N/A"
            End If




            ' The alarm fires when switch 4 or switch 3 differs from its setting box. The switch
            ' state is judged by the colour of lS4 or lS3 set above. Each firing shows frmalarm
            ' modally and disarms the alarm.
            If alarmactive Then
                If chkSafe4.Checked = True And lS4.BackColor <> Color.DarkGreen Then
                    btn_alarm.Text = "Alert"
                    Application.DoEvents()
                    frmalarm.ShowDialog()
                    alarmactive = False
                End If

                If chkSafe4.Checked = False And lS4.BackColor = Color.DarkGreen Then
                    btn_alarm.Text = "Alert"
                    Application.DoEvents()
                    frmalarm.ShowDialog()
                    alarmactive = False
                End If

                If chkSafe3.Checked = True And lS3.BackColor <> Color.DarkGreen Then
                    btn_alarm.Text = "Alert"
                    Application.DoEvents()
                    frmalarm.ShowDialog()
                    alarmactive = False
                End If

                If chkSafe3.Checked = False And lS3.BackColor = Color.DarkGreen Then
                    btn_alarm.Text = "Alert"
                    Application.DoEvents()
                    frmalarm.ShowDialog()
                    alarmactive = False
                End If

            End If


        Catch ex As Exception

            ' Each logged exception opens the log in append mode and closes it again.
            If loggingenabled Then
                Dim writer As StreamWriter = New StreamWriter(logfile, True)
                writer.WriteLine("Exception:" + ex.Message + vbCrLf)
                writer.Close()
            End If

        End Try

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Lets the user pick a telescope driver with the ASCOM chooser and saves the chosen id in the
    ''' settings.
    ''' </summary>
    Private Sub btnChoose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChoose.Click

        If loggingenabled Then
            Dim writer As StreamWriter = New StreamWriter(logfile, True)
            writer.WriteLine("Chooser Started" + vbCrLf)
            writer.Close()
        End If

        Dim myChooser As ASCOM.Utilities.Chooser

        myChooser = New ASCOM.Utilities.Chooser
        myChooser.DeviceType = "Telescope"
        ' The chooser opens with the previous choice preselected, and its return value replaces
        ' the saved id.
        My.Settings.scopechoice = myChooser.Choose(My.Settings.scopechoice)

    End Sub

    ''' <summary>
    ''' Toggles the telescope connection. It creates the driver from the saved chooser id on first
    ''' use, connects and sets up the park controls, or disconnects and disposes the driver.
    ''' </summary>
    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        Try
            If myscope Is Nothing Then
                myscope = New ASCOM.DriverAccess.Telescope(My.Settings.scopechoice)
            End If

            ' When the driver is already connected while the button still reads "Connect Scope",
            ' only the button text is updated.
            If btnConnect.Text = "Connect Scope" And myscope.Connected Then
                sender.Text = "Connected"
                Exit Sub
            End If

            If Not myscope.Connected Then
                myscope.Connected = True
                sender.Text = "Connected"

                ' btnPark is enabled only when the driver reports CanPark, and the label reflects
                ' AtPark at connect time.
                If myscope.CanPark Then
                    btnPark.Enabled = True
                    If myscope.AtPark Then
                        lblPark.Text = "Parked"
                    Else
                        lblPark.Text = "UnParked"
                    End If
                Else
                    btnPark.Enabled = False
                End If

                Exit Sub
            End If

            ' Reached only when the driver is connected. It disconnects, disposes, and drops the
            ' reference, so the next click creates a new driver.
            myscope.Connected = False
            myscope.Dispose()

            sender.Text = "Connect Scope"
            lblPark.Text = ""
            myscope = Nothing

        Catch OScope As Exception
            MsgBox(OScope.Message, 0, AppName)
        End Try
    End Sub

    ''' <summary>
    ''' Parks or unparks the telescope depending on AtPark, updates the label, and logs the action.
    ''' </summary>
    Private Sub btnPark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPark.Click

        If myscope Is Nothing OrElse Not myscope.Connected Then
            MsgBox("Connect the telescope first", 0, AppName)
            Exit Sub
        End If

        If myscope.AtPark Then
            myscope.Unpark()

            lblPark.Text = "Unparked"

            If loggingenabled Then
                Dim writer As StreamWriter = New StreamWriter(logfile, True)
                writer.WriteLine("Scope Unparked" + vbCrLf)
                writer.Close()
            End If
        Else
            lblPark.Text = "Parking"
            myscope.Park()
            lblPark.Text = "Parked"
            If loggingenabled Then
                Dim writer As StreamWriter = New StreamWriter(logfile, True)
                writer.WriteLine("Scope Parked" + vbCrLf)
                writer.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The telescope buttons follow the mount checkbox. enablecontrols uses the saved mnt_checked
    ''' setting for the same buttons instead.
    ''' </summary>
    Private Sub chk_mount_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_mount.CheckedChanged

        If sender.checked Then
            btnConnect.Enabled = True
            btnChoose.Enabled = True
            btnPark.Enabled = True
        Else
            btnConnect.Enabled = False
            btnChoose.Enabled = False
            btnPark.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Switches the roof position checks off after a confirmation, or back on. limitchecks chooses
    ''' between the normal and the alternate direction codes in btn_Raise_Click.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If sender.checked Then

            Dim result As DialogResult = MessageBox.Show("This will override the roof position check and will allow the roof to open or close irrespective of the current position.  This could have SERIOUS consequences! Are you sure this is what you want? If you want to proceed press OK otherwise click Cancel.", AppName, MessageBoxButtons.OKCancel)
            If result = DialogResult.Cancel Then
                ' On Cancel the box is unticked again and the checks stay on.
                System.Threading.Thread.Sleep(1000)
                sender.checked = False
                limitchecks = True
            Else
                MsgBox("Position checks have been disabled. Press Open or Close", 0, AppName)
                limitchecks = False
            End If

        Else
            MsgBox("Position checks have been restored.", 0, AppName)
            limitchecks = True
        End If

    End Sub

    ''' <summary>
    ''' Saves the four setting boxes to the ASCOM Dome profile under driverid and sends them to the
    ''' controller with &amp;H45, so the controller and the profile hold the same flags.
    ''' </summary>
    Private Sub btnSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSet.Click

        Dim Safe1, Safe2, Alarm1, Alarm2 As Byte

        Dim written As UInt32

        ' The profile entries hold "True" or "False" strings, while the controller gets 1 or 0.
        Dim p As ASCOM.Utilities.Profile = New ASCOM.Utilities.Profile()
        p.DeviceType = "Dome"


        If chkSafe1.Checked Then
            Safe1 = 1
            p.WriteValue(driverid, "Safe1", "True")
        Else
            Safe1 = 0
            p.WriteValue(driverid, "Safe1", "False")
        End If

        If chkSafe2.Checked Then
            Safe2 = 1
            p.WriteValue(driverid, "Safe2", "True")
        Else
            Safe2 = 0
            p.WriteValue(driverid, "Safe2", "False")
        End If


        If chkSafe3.Checked Then
            Alarm1 = 1
            p.WriteValue(driverid, "Alarm1", "True")
        Else
            Alarm1 = 0
            p.WriteValue(driverid, "Alarm1", "False")
        End If


        If chkSafe4.Checked Then
            Alarm2 = 1
            p.WriteValue(driverid, "Alarm2", "True")
        Else
            Alarm2 = 0
            p.WriteValue(driverid, "Alarm2", "False")
        End If


        If loggingenabled Then
            Dim writer As StreamWriter = New StreamWriter(logfile, True)
            writer.WriteLine("Setting Saved" + vbCrLf)
            writer.Close()
        End If


        ' &H45 carries the flags as bytes 1 to 4 in the order Safe1, Safe2, Alarm1, Alarm2, the
        ' same order in which the &H44 reply fills chkSafe1 to chkSafe4.
        fillbuffer(&H45, Safe1, Safe2, Alarm1, Alarm2)
        _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
        emptybuffer()

        ' The 50 ms sleep blocks without pumping messages.
        System.Threading.Thread.Sleep(50)


        If loggingenabled Then
            Dim writer As StreamWriter = New StreamWriter(logfile, True)
            writer.WriteLine("Setting save post read" + vbCrLf)
            writer.Close()
        End If

    End Sub


    ''' <summary>
    ''' btn_Connect and btnExit stay enabled, so the user can still connect or exit.
    ''' </summary>
    Private Sub disablecontrols()

        btn_Raise.Enabled = False
        chkSafe1.Enabled = False
        chkSafe2.Enabled = False
        chkSafe3.Enabled = False
        chkSafe4.Enabled = False
        btnChoose.Enabled = False
        btnPark.Enabled = False
        btnSet.Enabled = False
        btnConnect.Enabled = False
        chk_mount.Enabled = False
        chkWeather.Enabled = False


        lblState.ForeColor = Color.Gray
        lblOpen.BackColor = Color.Gray
        lblClose.BackColor = Color.Gray
        lblState.Text = ""

        btnStartup.Enabled = False
        btnShutdown.Enabled = False
        btnSet.Enabled = False
        btn_alarm.Enabled = False

        chkPier.Enabled = False
        txtPier.Enabled = False
        txtPierdown.Enabled = False

        btn12v.Enabled = False
        chkRelay5.Enabled = False
        btnRaise.Enabled = False
        btnLower.Enabled = False


    End Sub

    ''' <summary>
    ''' Enables the controller controls after a connect. The telescope buttons follow the saved
    ''' mnt_checked setting.
    ''' </summary>
    Private Sub enablecontrols()

        btn_Raise.Enabled = True
        chkSafe1.Enabled = True
        chkSafe2.Enabled = True
        chkSafe3.Enabled = True
        chkSafe4.Enabled = True
        btnSet.Enabled = True
        chk_mount.Enabled = True
        chkWeather.Enabled = True

        If My.Settings.mnt_checked Then
            btnConnect.Enabled = True
            btnChoose.Enabled = True
            btnPark.Enabled = True
        Else
            btnConnect.Enabled = False
            btnChoose.Enabled = False
            btnPark.Enabled = False
        End If

        btnStartup.Enabled = True
        btnShutdown.Enabled = True
        btnSet.Enabled = True
        btn_alarm.Enabled = True

        chkPier.Enabled = True
        txtPier.Enabled = True
        txtPierdown.Enabled = True

        btn12v.Enabled = True
        chkRelay5.Enabled = True
        btnRaise.Enabled = True
        btnLower.Enabled = True

    End Sub


    ''' <summary>
    ''' Marks the controller as disconnected after a device removal: it disables the controls, stops
    ''' polling, and deregisters both pipes.
    ''' </summary>
    Private Sub accesscontrol()

        ' Marshals the call to the form's thread when needed, since the controls may only be
        ' touched from that thread.
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf accesscontrol))
        End If

        btn_Connect.Text = "Connect Scope"
        isconnected = False
        disablecontrols()
        Application.DoEvents()
        tmrPoll.Stop()

        'Deregister Pipe
        _connected2 = False
        _attached2 = False
        AHid_Deregister(_OBS_IN_PIPE)

        _OBS_IN_PIPE = 0

        'Deregister Pipe
        _connected1 = False
        _attached1 = False
        AHid_Deregister(_OBS_OUT_PIPE)

        _OBS_OUT_PIPE = 0

    End Sub

    ''' <summary>
    ''' Startup sequence: it requires a connected telescope, unparks it unless chkSkipUnpark is
    ''' ticked, opens the roof if it is labelled Closed, and then raises the pier for the entered
    ''' number of timer ticks.
    ''' </summary>
    Private Sub btnStartup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartup.Click

        'Startup
        'First checks if the scope is connected
        'If it is, unparks it.
        'Opens the Roof

        Dim written As UInt32


        If myscope Is Nothing Then
            MsgBox("Connect the telescope first", 0, AppName)

            Exit Sub
        End If

        If Not myscope.Connected Then
            MsgBox("Connect the telescope first", 0, AppName)

            Exit Sub
        End If

        If chkSkipUnpark.Checked = False Then

            myscope.Unpark()
            btnPark.Enabled = True
            lblPark.Text = "Unparking Scope"

            ' Spins without pumping messages until the driver no longer reports AtPark, so the
            ' form does not respond meanwhile.
            Do While myscope.AtPark
                'Waiting for scope to unpark

            Loop
        End If
        lblPark.Text = "UnParked"


        'Open roof

        If lblState.Text = "Closed" Then
            ' The roof is opened only when the last poll labelled it Closed.
            btn_Raise_Click(sender, e)
        End If

        ' The pier is raised after the roof routine returns. tmrPier sends the stop and restarts
        ' tmrPoll.
        If chkPier.Checked = True Then
            ' The pier is raised only when txtPier holds a number, and polling is stopped first so
            ' that tmrPier_Tick can restart it.
            If IsNumeric(txtPier.Text) Then
                tmrPoll.Stop()
                System.Threading.Thread.Sleep(1000)


                If loggingenabled Then
                    Dim writer As StreamWriter = New StreamWriter(logfile, True)
                    writer.WriteLine("SU: Raising Pier" + vbCrLf)
                    writer.Close()
                End If

                ' &H32/3 starts the pier moving up, the same command btnRaise_MouseDown sends.
                ' tmrPier_Tick later sends &H34/3.
                fillbuffer(&H32, &H3, 0, 0, 0)
                _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
                emptybuffer()


                ' CInt rounds, so for example "5.5" becomes 6 ticks.
                pierseconds = CInt(txtPier.Text)
                tmrPier.Enabled = True
                tmrPier.Start()
                lblClose.BackColor = Color.Orange
                lblOpen.BackColor = Color.Orange
                lblState.ForeColor = Color.Orange
                lblState.Text = "Pier Rising"
                btn_Raise.Text = "Pier Rising"
                ' Spins only while piermoving is True.
                While piermoving = True
                    Application.DoEvents()
                End While


            End If
        End If

    End Sub

    ''' <summary>
    ''' Shutdown sequence: it parks the telescope and waits for AtPark, lowers the pier for the
    ''' number of ticks in txtPierdown if chkPier is ticked, closes the roof if the last poll
    ''' reported it open, and restarts polling. tmrPoll_Tick also calls it on a weather change to
    ''' unsafe.
    ''' </summary>
    Private Sub btnShutdown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShutdown.Click

        'Shutdown
        'Park scope
        'Close the roof

        Dim written As UInt32

        If myscope Is Nothing Then
            MsgBox("Connect the telescope first", 0, AppName)

            Exit Sub
        End If

        If Not myscope.Connected Then
            MsgBox("Connect the telescope first", 0, AppName)

            Exit Sub
        End If


        ' btnPark is disabled while parking and enabled again only if parking fails.
        btnPark.Enabled = False
        lblPark.Text = "Parking Scope"

        Try

            myscope.Park()

            ' This spins without pumping messages until the driver reports parked. An exception
            ' from Park or AtPark stops the shutdown before the pier and roof move.
            Do While myscope.AtPark = False
                'Waiting for scope to park

            Loop


        Catch Oscope As Exception
            MsgBox("The telescope could not be parked. " & Oscope.Message, 0, AppName)
            btnPark.Enabled = True
            Exit Sub
        End Try

        lblPark.Text = "Parked"

        If chkPier.Checked = True Then

            ' piermoving is set when the pier is lowered, and tmrPierDown_Tick clears it when the
            ' lowering time is up.
            piermoving = True

            ' Polling is stopped during the pier move and restarted near the end of this method.
            tmrPoll.Stop()
            System.Threading.Thread.Sleep(1000)

            ' &H32/4 starts the pier moving down, the same command btnLower_MouseDown sends.
            ' tmrPierDown_Tick sends the matching &H34/4.
            fillbuffer(&H32, &H4, 0, 0, 0)
            _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
            emptybuffer()

            tmrPierDown.Enabled = True
            tmrPierDown.Start()
            lblClose.BackColor = Color.Orange
            lblOpen.BackColor = Color.Orange
            lblState.ForeColor = Color.Orange
            lblState.Text = "Pier Lowering"
            btn_Raise.Text = "Pier Lowering"
            While piermoving = True
                Application.DoEvents()
            End While

        End If


        ' tmrPoll is stopped during the pier step, so lblState may read "Pier Lowering" here; the
        ' last poll's roofstate tells whether the roof is open. btn_Raise_Click takes its
        ' direction from the &H46 reply, so it is called only for an open roof.
        If roofstate = 2 Then
            btn_Raise_Click(sender, Nothing)
        End If

        ' Polling restarts even when the roof was not moved.
        tmrPoll.Start()
        aborting = False

        lblPark.Text = "Parked"

    End Sub

    ''' <summary>
    ''' Fires once after the arming delay. It arms the alarm that tmrPoll_Tick checks and stops
    ''' itself.
    ''' </summary>
    Private Sub tmralarm_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmralarm.Tick

        alarmactive = True
        tmralarm.Stop()
        btn_alarm.Text = "Active"

    End Sub


    ''' <summary>
    ''' The button text holds the state. "Set Alarm" starts the arming timer, and any other text
    ''' disarms the alarm and stops the timer.
    ''' </summary>
    Private Sub btn_alarm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_alarm.Click


        If sender.text = "Set Alarm" Then
            tmralarm.Enabled = True
            tmralarm.Start()
            btn_alarm.Text = "Activating"

        Else
            tmralarm.Stop()
            alarmactive = False
            btn_alarm.Text = "Set Alarm"

        End If

    End Sub

    ''' <summary>
    ''' Counts ticks during a pier raise and sends &amp;H34/3 once secondcount reaches pierseconds.
    ''' It then resets the counter and restarts polling.
    ''' </summary>
    Private Sub tmrPier_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPier.Tick

        Dim written As UInt32

        ' Ticks are 1 s apart and the stop is sent on the tick where the count already reaches
        ' pierseconds. For example, pierseconds 5 stops the pier about 6 s after the start.
        If secondcount >= pierseconds Then
            tmrPier.Stop()
            tmrPier.Enabled = False
            secondcount = 0
            fillbuffer(&H34, &H3, 0, 0, 0)
            _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
            emptybuffer()

            tmrPoll.Start()
        Else
            secondcount += 1
        End If

    End Sub

    ''' <summary>
    ''' Replaces non-numeric text with "0". That change raises TextChanged again, which passes
    ''' because "0" is numeric. Clearing the box also shows the message, since an empty string is
    ''' not numeric.
    ''' </summary>
    Private Sub txtPier_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPier.TextChanged
        If Not IsNumeric(sender.text) Then

            MsgBox("Enter a numeric value.", 0, AppName)
            sender.text = "0"
        End If
    End Sub

    ''' <summary>
    ''' Counts ticks during a pier lowering and sends &amp;H34/4 once the count reaches the value in
    ''' txtPierdown, then resets the counter. Unlike tmrPier_Tick, it does not restart polling;
    ''' btnShutdown_Click does that.
    ''' </summary>
    Private Sub tmrPierDown_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPierDown.Tick
        Dim written As UInt32


        ' txtPierdown is re-read on every tick, so editing it during a lowering moves the stop
        ' point. A value already passed, or one that is not a number (read as 0), stops it at once.
        pierseconds = Val(txtPierdown.Text)

        ' For example, with txtPierdown at "4", ticks 1 to 4 raise secondcount from 0 to 4, and
        ' tick 5 sends the stop.
        If secondcount >= pierseconds Then
            tmrPierDown.Stop()
            tmrPierDown.Enabled = False
            secondcount = 0
            fillbuffer(&H34, &H4, 0, 0, 0)
            _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
            emptybuffer()
            ' This is the only place piermoving is cleared. It ends the wait loop in
            ' btnShutdown_Click.
            piermoving = False


        Else
            secondcount += 1
        End If

    End Sub

    ''' <summary>
    ''' Toggles the relay with &amp;H32/5 and &amp;H34/5 and colours lbl12v green for on and red for
    ''' off.
    ''' </summary>
    Private Sub btn12v_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn12v.Click

        Dim written As UInt32

        ' r5state tracks only this button. The relay-5 switching in btn_Raise_Click changes
        ' lbl12v but not r5state.
        If r5state Then
            fillbuffer(&H34, &H5, 0, 0, 0)
            _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
            emptybuffer()
            lbl12v.BackColor = Color.DarkRed
            r5state = False
        Else
            fillbuffer(&H32, &H5, 0, 0, 0)
            _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
            emptybuffer()
            lbl12v.BackColor = Color.DarkGreen
            r5state = True
        End If

    End Sub

    ''' <summary>
    ''' Pier jog: pressing sends &amp;H32/3 and releasing sends &amp;H34/3. tmrPoll is paused between
    ''' the two and restarted on mouse up.
    ''' </summary>
    Private Sub btnRaise_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnRaise.MouseDown

        ' Polling stops while the button is held, so poll commands do not interleave with the jog.
        tmrPoll.Stop()

        If loggingenabled Then
            Dim writer As StreamWriter = New StreamWriter(logfile, True)
            writer.WriteLine("Raise MouseDN" + vbCrLf)
            writer.Close()
        End If

        Dim written As UInt32

        fillbuffer(&H32, &H3, 0, 0, 0)

        _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
        emptybuffer()

    End Sub

    ''' <summary>
    ''' Releasing the button sends the stop and resumes polling.
    ''' </summary>
    Private Sub btnRaise_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnRaise.MouseUp

        If loggingenabled Then
            Dim writer As StreamWriter = New StreamWriter(logfile, True)
            writer.WriteLine("Raise MU" + vbCrLf)
            writer.Close()
        End If

        Dim written As UInt32

        fillbuffer(&H34, &H3, 0, 0, 0)

        _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
        emptybuffer()


        tmrPoll.Start()

    End Sub


    ''' <summary>
    ''' Pier lower jog, mirroring the raise jog with argument 4: &amp;H32/4 on press, with polling
    ''' paused.
    ''' </summary>
    Private Sub btnLower_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnLower.MouseDown

        tmrPoll.Stop()

        If loggingenabled Then
            Dim writer As StreamWriter = New StreamWriter(logfile, True)
            writer.WriteLine("Lower MD" + vbCrLf)
            writer.Close()
        End If

        Dim written As UInt32

        fillbuffer(&H32, &H4, 0, 0, 0)

        _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
        emptybuffer()


    End Sub

    ''' <summary>
    ''' Sends &amp;H34/4 on release and resumes polling.
    ''' </summary>
    Private Sub btnLower_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnLower.MouseUp


        If loggingenabled Then
            Dim writer As StreamWriter = New StreamWriter(logfile, True)
            writer.WriteLine("Lower MU" + vbCrLf)
            writer.Close()
        End If

        Dim written As UInt32

        fillbuffer(&H34, &H4, 0, 0, 0)

        _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
        emptybuffer()


        tmrPoll.Start()

    End Sub

    ''' <summary>
    ''' Refreshes the park label and button text from the driver on each tick, and logs the reported
    ''' state each time when logging is on. It does nothing while no driver is connected.
    ''' </summary>
    Private Sub tmrPark_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPark.Tick
        If myscope Is Nothing Then
            Exit Sub
        End If

        If myscope.Connected Then

            If myscope.AtPark Then
                lblPark.Text = "Park"
                btnPark.Text = "UnPark"
                If loggingenabled Then
                    Dim writer As StreamWriter = New StreamWriter(logfile, True)
                    writer.WriteLine("Scope Reported Park" + vbCrLf)
                    writer.Close()
                End If
            Else
                lblPark.Text = "UnParked"
                btnPark.Text = "Park"

                If loggingenabled Then
                    Dim writer As StreamWriter = New StreamWriter(logfile, True)
                    writer.WriteLine("Scope Reported UnPark" + vbCrLf)
                    writer.Close()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks for the live switch states with &amp;H48, waits for the reply, and returns True only
    ''' when switches 1 and 2 match chkSafe1 and chkSafe2. Switches 3 and 4 are not compared here;
    ''' they feed the alarm check instead.
    ''' </summary>
    Private Function safetyswitches() As Boolean

        Dim written As UInt32

        fillbuffer(&H48, 0, 0, 0, 0)
        _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, written)
        emptybuffer()

        System.Threading.Thread.Sleep(100)

        ' The flag is cleared after the Sleep and still before the reply can be handled, because
        ' Sleep does not pump messages. Only the DoEvents loop below lets the &H48 reply set it.
        safetyswitchcheck = False

        ' There is no timeout, so without an &H48 reply this loop keeps spinning.
        While safetyswitchcheck = False
            Application.DoEvents()
        End While

        safetyswitches = True

        ' For example, chkSafe1 ticked with sw1 True and chkSafe2 unticked with sw2 True returns
        ' False, because switch 2 differs.
        If chkSafe1.Checked <> sw1 Then
            safetyswitches = False
        End If

        If chkSafe2.Checked <> sw2 Then
            safetyswitches = False
        End If

    End Function

End Class
End Namespace
