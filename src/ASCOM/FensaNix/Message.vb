' Drives a roof controller over USB HID through the native AHid.dll from inside a WinForms form.
' On WM_CREATE the form loads the DLL from the ASCOM Dome folder and initialises it with its own
' window handle. After that, device-change and data-received messages arrive in WndProc, which
' updates the attach flags and parses each input report into public state fields. A timer sends a
' "G" request on the out pipe and waits briefly for the reply that sets roofstate. It then stores
' DomeState in the ASCOM profile and colours the two lamps. The pipe handles and report sizes are
' public fields that this form reads but never assigns itself.
Imports System.Text
Imports ASCOM.Utilities
Imports System.Runtime.InteropServices
Namespace ASCOM.FensaNix
Public Class message

#Region "Declarations"

    ''' <summary>
    ''' Lets the DLL be loaded from a computed path; once that module is in the process, the
    ''' DllImport calls below that name "AHid.dll" resolve to it.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32" _
       Alias "LoadLibraryA" _
       (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpLibFileName As String) _
       As IntPtr

    ''' <summary>
    ''' Takes the form's window handle; the library's notifications are then handled in WndProc,
    ''' including AHID_DATARECEIVED.
    ''' </summary>
    <DllImport("AHid.dll", EntryPoint:="AHid_Init", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Init(ByVal Wnd As IntPtr, ByVal Parm1() As Byte) As Integer
    End Function
    ''' <summary>
    ''' The interface handle comes back through the ByRef Intf argument.
    ''' </summary>
    <DllImport("AHid.dll", EntryPoint:="AHid_Register", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Register(ByRef Intf As IntPtr, ByVal Vid As UInt32, ByVal Pid As UInt32, ByVal Mi As Int32, ByVal ReportID As Byte, ByVal ReportSize As Byte, ByVal ReportType As Byte) As Integer
    End Function
    <DllImport("AHid.dll", EntryPoint:="AHid_Deregister", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Deregister(ByVal Intf As IntPtr) As Integer
    End Function
    <DllImport("AHid.dll", EntryPoint:="AHid_Write", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Write(ByVal Intf As IntPtr, ByVal Buffer() As Byte, ByVal BytesToWrite As UInt32, ByRef BytesWritten As UInt32) As Integer
    End Function
    <DllImport("AHid.dll", EntryPoint:="AHid_Read", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Read(ByVal Intf As IntPtr, ByVal Buffer() As Byte, ByVal BytesToRead As UInt32, ByRef BytesRead As UInt32) As Integer
    End Function
    <DllImport("AHid.dll", EntryPoint:="AHid_Request", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Request(ByVal Intf As IntPtr) As Integer
    End Function
    <DllImport("AHid.dll", EntryPoint:="AHid_Attached", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Attached(ByVal Intf As IntPtr, ByVal Wparam As IntPtr, ByVal Lparam As IntPtr) As Integer
    End Function
    <DllImport("AHid.dll", EntryPoint:="AHid_Find", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Find(ByVal Intf As IntPtr) As Integer
    End Function
    <DllImport("AHid.dll", EntryPoint:="AHid_Info", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function AHid_Info() As Integer
    End Function


    ' AHid1.dll application called constants and results
    Const WM_CREATE As Integer = 1          ' Windpws messages 
    ''' <summary>
    ''' WM_DEVICECHANGE is the Windows device arrival/removal message; AHID_DATARECEIVED is the
    ''' message number WndProc treats as "report ready".
    ''' </summary>
    Const WM_DEVICECHANGE As Integer = &H219    '
    Const AHID_DATARECEIVED As Integer = &H465    '
    'HID Application specifics
    Const AHID_REP_TYPE_INT_IN As Integer = 0
    Const AHID_REP_TYPE_INT_OUT As Integer = 1
    Const AHID_REP_TYPE_FEATURE As Integer = 2

    ' Connection constants
    Const AHID_OK As Integer = 0
    ''' <summary>
    ''' Of these results only OK, DEVICE_ATTACHED and DEVICE_REMOVED are compared anywhere in this
    ''' class.
    ''' </summary>
    Const AHID_DEVICE_ATTACHED As Integer = 1
    Const AHID_DEVICE_REMOVED As Integer = 2
    Const AHID_NOT_LISTED As Integer = 3
    Const AHID_IO_ERROR As Integer = 4
    Const AHID_NOT_INITIALIZED As Integer = 5
    Const AHID_LICENSE_ERROR As Integer = 6
    Const AHID_OTHER_ERROR As Integer = 7
    Const AHID_WRONG_PARAMETER As Integer = 8

    ' Recurence diagnostics
    'Windows register vars instances for AHid1
    Public _OBS_OUT_PIPE As IntPtr
    ''' <summary>
    ''' This group describes the out pipe, which receives the writes made by the timer.
    ''' </summary>
    Public _vid1 As UInt32
    Public _pid1 As UInt32
    Public _repSize1 As Byte
    Public _repID1 As Byte
    Public _register1 As Integer
    Public _deregister1 As Integer
    Public _write1 As Integer
    Public _connected1 As Boolean
    Public _attached1 As Boolean
    Public _outputCount1 As Integer
    'Windows register vars instances for AHid2
    Public _OBS_IN_PIPE As IntPtr
    ''' <summary>
    ''' This group describes the in pipe, which Dlg_OnDataReceived reads from.
    ''' </summary>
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
    ' Buffers for reading data from and sending data to the HID device
    Dim BufferOut(9) As Byte
    Dim isconnected As Boolean = False
    ' Buffers for reading and writing data ' input buffer
    Dim BufferIn(9) As Byte
    Public disco As Boolean = False
    ''' <summary>
    ''' Set to 0 by the timer while it waits; a "G" reply sets it to 1 (open) or 2 (closed).
    ''' </summary>
    Public roofstate As Integer
    Public roofopen As Integer
    Public roofclose As Integer
    Public safeswitch As Integer
    Public safe1 As Boolean
    Public safe2 As Boolean
#End Region


    'Windows register for ahid1 and ahid2
    Private Sub LoadAHidDll()
        Dim folder As String
        ' The DLL must match the process bitness, so the folder is chosen from Is64BitProcess.
        If Environment.Is64BitProcess Then
            folder = "Common Files\ASCOM\Dome\x64\"
        Else
            folder = "Common Files\ASCOM\Dome\x86\"
        End If
        ' For a 64-bit process this gives Program Files\Common Files\ASCOM\Dome\x64\AHid.dll.
        Dim DllLocation As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), folder, "AHid.dll")
        ' The parameterless Win32Exception picks up the last Win32 error, so the caller's catch
        ' receives the load failure reason.
        If LoadLibrary(DllLocation) = IntPtr.Zero Then 'an error occurred
            Throw New System.ComponentModel.Win32Exception()
        End If
    End Sub
    ' Getting messages from device
    Protected Sub Dlg_OnCreate(ByRef m As System.Windows.Forms.Message)
        Dim name() As Byte = System.Text.Encoding.ASCII.GetBytes("YOUR_AHID_LICENSE_KEY") ' licence key for the AHid dll
        'begin windows register code

        ' The catch covers exceptions thrown by the load and the call, such as the library not being
        ' found. The returned status is not checked.
        Try
            LoadAHidDll() '<== force the dll to load
            AHid_Init(m.HWnd, name)
        Catch
            MessageBox.Show("An important application component could not be found!", "Error!", MessageBoxButtons.OK)
            Application.Exit()
        End Try
        'end windows register code
    End Sub
    Protected Sub Dlg_OnDeviceChange(ByRef m As System.Windows.Forms.Message)
        disco = True
        Dim ret1 As Integer
        Dim ret2 As Integer
        ' Both interfaces are tested against the same WParam/LParam; any result other than
        ' ATTACHED or REMOVED leaves the flag as it was.
        ret1 = AHid_Attached(_OBS_OUT_PIPE, m.WParam, m.LParam)
        If ret1 = AHID_DEVICE_ATTACHED Then
            _attached1 = True
        ElseIf ret1 = AHID_DEVICE_REMOVED Then
            _attached1 = False
        End If

        ret2 = AHid_Attached(_OBS_IN_PIPE, m.WParam, m.LParam)
        If ret2 = AHID_DEVICE_ATTACHED Then
            _attached2 = True

        ElseIf (ret2 = AHID_DEVICE_REMOVED) Then
            _attached2 = False

        End If
        ' Close goes through message_FormClosing, which only hides the form unless reallyclosing
        ' is True.
        Me.Close()


    End Sub
    ''' <summary>
    ''' Reads one report and maps its first byte (a letter command) and second byte onto the public
    ''' state fields.
    ''' </summary>
    Protected Sub Dlg_OnDataReceived(ByRef m As System.Windows.Forms.Message)
        Dim readBuffer() As Byte = New Byte(8) {}
        Dim bytesRead As UInteger
        Dim ret As Integer
        Dim safestate As Integer = 1


        ' If the read fails, nothing is copied and no state field changes.
        ret = AHid_Read(_OBS_IN_PIPE, readBuffer, _repSize2, bytesRead)

        If ret = AHID_OK Then
            ' Copies the first _repSize2 bytes into BufferIn, so bytes beyond the report size keep
            ' earlier contents.
            For i As Integer = 0 To _repSize2 - 1
                BufferIn(i) = readBuffer(i)
            Next
            _inputCount2 += 1

            ' With "G", a second byte of exactly 1 means open and any other value means closed.
            If BufferIn(0) = Asc("G") Then
                If BufferIn(1) = 1 Then
                    roofstate = 1 ' teget state on
                Else
                    roofstate = 2
                End If
            End If

            ' roofopen and roofclose are only ever set to 1 here; nothing in this class resets
            ' them.
            If BufferIn(0) = Asc("P") AndAlso BufferIn(1) = 37 Then
                roofopen = 1
            End If

            If BufferIn(0) = Asc("Z") AndAlso BufferIn(1) = 38 Then
                roofclose = 1
            End If

            If BufferIn(0) = Asc("H") Then ' The SAFE light operator

                ' safestate becomes 2 when the reported bit differs from safe1; for example byte 1
                ' = 1 with safe1 False gives 2, and byte 1 = 1 with safe1 True leaves 1.
                If BufferIn(1) = 1 AndAlso safe1 = False Then
                    safestate = 2
                End If

                If BufferIn(1) = 0 AndAlso safe1 = True Then
                    safestate = 2
                End If

                safeswitch = safestate


                If Not (safeswitch = 1) And Not (safeswitch = 2) Then
                    safeswitch = 2
                End If

            End If

        End If
    End Sub
    ''' <summary>
    ''' Handlers run before MyBase.WndProc so the form's default handling of every message,
    ''' WM_CREATE included, still happens afterwards.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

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
    'Reading from ahid1 pipe
    'Sending to ahid2 pipe
    Public tmrobsbool As Boolean = False
    Public tmrshuttbool As Boolean = False
    Public reallyclosing As Boolean = False

    Private Sub message_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Unless the tray Exit item set reallyclosing, closing just hides the window and cancels,
        ' so the form keeps receiving device messages.
        If reallyclosing = False Then
            Me.WindowState = FormWindowState.Minimized
            Me.Visible = False
            e.Cancel = True
        End If
    End Sub

    Private Sub message_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown

    End Sub

    ''' <summary>
    ''' Each tick requests the roof state and reflects the answer in the ASCOM profile and the two
    ''' lamp labels.
    ''' </summary>
    Private Sub tmrmessage_Tick(sender As System.Object, e As System.EventArgs) Handles tmrmessage.Tick

        Dim bytesWritten As UInteger

        Dim driverProfile As New Profile

        driverProfile.DeviceType = "Dome"

        '------------REQUEST THE STATE----------------------
        fillbuffer(Asc("G"))
        ' Sends the single-letter "G" command; the write result is kept in _write1 but not
        ' inspected here.
        _write1 = AHid_Write(_OBS_OUT_PIPE, BufferOut, _repSize1, bytesWritten)
        ' Zeroes the first six bytes after the send so the next command starts from a clean
        ' buffer.
        emptybuffer()

        roofstate = 0
        ' The loop waits until a reply sets roofstate; on a "G" reply Dlg_OnDataReceived sets it
        ' to 1 or 2. DoEvents keeps the message pump running so that reply can be handled during
        ' the wait. It waits half a second at most, so a controller that does not answer leaves
        ' roofstate 0, and the lamps and DomeState as they were.
        Dim replywait As Date = Date.Now.AddMilliseconds(500)
        While roofstate = 0 And Date.Now < replywait
            Application.DoEvents()
        End While

        ' An exception from the profile write is swallowed. It also skips the lamp colours in this
        ' block, which the Select Case below then sets again.
        Try
            If roofstate = 1 Then
                driverProfile.WriteValue("ASCOM.FensaNix.Dome", "DomeState", "True") 'THE DOME IS OPEN
                lblOpen.BackColor = Color.DarkRed
                LblClose.BackColor = Color.Green
            ElseIf roofstate = 2 Then
                driverProfile.WriteValue("ASCOM.FensaNix.Dome", "DomeState", "False") 'DOME IS CLOSED
                lblOpen.BackColor = Color.Green
                LblClose.BackColor = Color.DarkRed
            End If
        Catch ex As Exception

        End Try
        driverProfile.Dispose()


        '---------------------VALDANIA ROOF STATUS---------------------------

        Select Case roofstate

            ' Repeats the colouring from roofstate alone, so the lamps follow the reply even if
            ' the profile write threw; roofstate 0 leaves them unchanged.
            Case 1
                lblOpen.BackColor = Color.DarkRed
                LblClose.BackColor = Color.Green
            Case 2
                lblOpen.BackColor = Color.Green
                LblClose.BackColor = Color.DarkRed

        End Select

    End Sub
    ' writing fuff in the 6 byte buffer. Valdania commads are one latter terminated by 6 whites. 
    Private Function fillbuffer(ByVal b1 As Byte, Optional ByVal b2 As Byte = 0, Optional ByVal b3 As Byte = 0, Optional ByVal b4 As Byte = 0, Optional ByVal b5 As Byte = 0, Optional ByVal b6 As Byte = 0) As Boolean

        ' Put a data in a byte
        BufferOut(0) = b1
        ' Bytes 6 to 9 are never written here, so they keep whatever they held before.
        BufferOut(1) = b2
        BufferOut(2) = b3
        BufferOut(3) = b4
        BufferOut(4) = b5
        BufferOut(5) = b6

        ' The result is always True, and the timer ignores it.
        Return True
    End Function
    'empthy the buffer in the end of the day
    Private Sub emptybuffer()

        ' Only the six bytes fillbuffer writes are cleared.
        BufferOut(0) = 0
        BufferOut(1) = 0
        BufferOut(2) = 0
        BufferOut(3) = 0
        BufferOut(4) = 0
        BufferOut(5) = 0
        Return
    End Sub

    ''' <summary>
    ''' Restores the hidden window from the tray icon; WindowState must return to Normal, because
    ''' FormClosing minimised it.
    ''' </summary>
    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick

        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.Activate()
        Me.Focus()

    End Sub

    Private Sub tsmOpen_Click(sender As System.Object, e As System.EventArgs) Handles tsmOpen.Click
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.Activate()
        Me.Focus()
    End Sub

    Private Sub tsmExit_Click(sender As System.Object, e As System.EventArgs) Handles tsmExit.Click
        ' Must be set before Close, otherwise message_FormClosing cancels the close and hides the
        ' form instead.
        reallyclosing = True
        Me.Close()

    End Sub

    Private Sub message_Load(sender As Object, e As System.EventArgs) Handles Me.Load

    End Sub
End Class
End Namespace
