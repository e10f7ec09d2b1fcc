Imports System.Runtime.InteropServices
Imports System.Threading
Imports ASCOM.DeviceInterface
Imports ASCOM.Utilities
Imports ASCOM.Astrometry.AstroUtils
Imports System.IO

Namespace ASCOM.FensaNix
	'
	' Your driver's ID is ASCOM.FensaNix.Dome
	'
	' Your driver's COM ProgID is "ASCOM.FensaNix.Dome"
	'
	' The COM Class GUID is 292e7e08-facb-4b51-923c-f8a357a727b5
	'

	''' <summary>
	''' ASCOM Dome Driver for FensaNix.
	''' </summary>
	<Guid("292e7e08-facb-4b51-923c-f8a357a727b5")> _
	<ClassInterface(ClassInterfaceType.None)> _
	Public Class Dome
        Implements IDomeV2

#Region "Windows message IDs"
        Const WM_CREATE = &H1                       ' Window being created.
        Const WM_DEVICECHANGE = &H219               ' Device change event 
        Const AHID_DATARECEIVED = (&H465)           ' Input report arrived from device
#End Region

#Region "Report types"
        Const AHID_REP_TYPE_INT_IN = 0              ' Interrupt In Report
        Const AHID_REP_TYPE_INT_OUT = 1             ' Interrupt Out Report
        Const AHID_REP_TYPE_FEATURE = 2             ' Feature Report
#End Region

#Region "Error codes"
        ''' <summary>
        ''' AHid_Find results are compared only with AHID_OK. Every other code is treated the same
        ''' way, as a missing controller.
        ''' </summary>
        Const AHID_OK = 0                           ' Success 
        Const AHID_DEVICE_ATTACHED = 1
        Const AHID_DEVICE_REMOVED = 2
        Const AHID_NOT_LISTED = 3                   ' Device with the given VID and PID not found 
        Const AHID_IO_ERROR = 4                     ' Input / Output error 
        Const AHID_NOT_INITIALIZED = 5              ' Library not initialized 
        Const AHID_LICENSE_ERROR = 6                ' No license 
        Const AHID_OTHER_ERROR = 7                  ' Other error 
        Const AHID_WRONG_PARAMETER = 8
#End Region

        Const AppName As String = "FensaNix"         'Name used For Event log postings And As root For trace output

        Friend Shared driverID As String = "ASCOM.FensaNix.Dome"
        Private Shared driverDescription As String = "FensaNix Dome"
        Private Shared drivertitle As String = "FensaNix v1.6"
        Const VendorID As Long = &H4D8
        Const ProductID As Long = &HF53B

        Friend Shared comPortProfileName As String = "COM Port" 'Constants used for Profile persistence
        Friend Shared traceStateProfileName As String = "Trace Level"
        Friend Shared comPortDefault As String = "COM1"
        Friend Shared traceStateDefault As String = "False"
        ''' <summary>
        ''' The upper bound 8 gives nine bytes, and only the first repSize1 (8) are written.
        ''' fillbuffer sets indexes 0 to 5 only, so indexes 6 to 8 stay zero.
        ''' </summary>
        Dim BufferOut(8) As Byte
        ''' <summary>
        ''' This array has nine bytes, and reads ask for 8. Index 0 carries the echoed command byte
        ''' that the wait loops test. It must be cleared with emptybufferin before the next command
        ''' of the same kind, or a stale echo would end that wait before the controller answers.
        ''' </summary>
        Dim BufferIn8(8) As Byte
        Dim msgwnd As New message
        Friend Shared comPort As String ' Variables to hold the currrent device configuration
        Friend Shared traceState As Boolean
        Dim debug As Boolean = False    'variable used to write debug logging to disk. Set to true To enable, but use with caution

        Private p() As Process
        Private lastdomestate As Boolean
        ''' <summary>
        ''' This counts loop passes, not time. The value is larger than Int32.MaxValue (2147483647),
        ''' so this field and loopnumber must stay 64-bit.
        ''' </summary>
        Private timeout As Long = 2550000000

        Dim reallyclosing As Boolean = False
        ''' <summary>
        ''' It is cleared on every way out of an open or close, including an early return on a 98
        ''' reply or on tmrobsbool, so ShutterStatus stops reporting moving.
        ''' </summary>
        Dim inprogress As Boolean = False       'Boolean used So that when the dome is opening And closing the ShutterState returns as moving.

        Private connectedState As Boolean 'Private variable to hold the connected state
        Private utilities As Util 'Private variable to hold an ASCOM Utilities object
        Private astroUtilities As AstroUtils 'Private variable to hold an AstroUtils object to provide the Range method
        Private TL As TraceLogger 'Private variable to hold the trace logger object (creates a diagnostic log file with info that you specify)

        ''' <summary>
        ''' This is a cache only, and it starts False (closed) for every new instance. OpenShutter
        ''' and CloseShutter decide from this value alone whether to send a command, so CloseShutter
        ''' sends no close command until ShutterStatus or OpenShutter has set it True.
        ''' </summary>
        Private domeShutterState As Boolean = False 'Variable to hold the open/closed status of the shutter, true = Open

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Dome"/> class.
        ''' Must be public for COM registration.
        ''' </summary>
        Public Sub New()
            ' ReadProfile runs before TL exists. A Trace Level value that Convert.ToBoolean
            ' rejects therefore throws from the constructor with nothing logged.
            ReadProfile() ' Read device configuration from the ASCOM Profile store

            TL = New TraceLogger("", AppName)
            TL.Enabled = traceState
            TL.LogMessage("Dome", "Starting initialisation")
            If debug = True Then
                LogLine("Dome Starting initialisation")
            End If

            connectedState = False ' Initialise connected to false
            utilities = New Util() 'Initialise util object
            astroUtilities = New AstroUtils 'Initialise new astro utiliites object

            TL.LogMessage("Dome", "Completed initialisation")
            If debug = True Then
                LogLine("Dome Completed initialisation")
            End If
        End Sub

        '
        ' PUBLIC COM INTERFACE IDomeV2 IMPLEMENTATION
        '

#Region "Common properties and methods"
        ''' <summary>
        ''' Displays the Setup Dialog form.
        ''' If the user clicks the OK button to dismiss the form, then
        ''' the new settings are saved, otherwise the old values are reloaded.
        ''' THIS IS THE ONLY PLACE WHERE SHOWING USER INTERFACE IS ALLOWED!
        ''' </summary>
        Public Sub SetupDialog() Implements IDomeV2.SetupDialog
            ' consider only showing the setup dialog if not connected
            ' or call a different dialog if connected
            If IsConnected Then
                ' The dialog is still shown afterwards; only this notice depends on the
                ' connection.
                System.Windows.Forms.MessageBox.Show("Already connected, just press OK")
            End If

            Using F As SetupDialogForm = New SetupDialogForm()
                Dim result As System.Windows.Forms.DialogResult = F.ShowDialog()
                If result = DialogResult.OK Then
                    ' This saves the shared traceState and comPort fields as they stand after the
                    ' dialog closes. Cancel leaves the profile untouched.
                    WriteProfile() ' Persist device configuration values to the ASCOM Profile store
                End If
            End Using
        End Sub

        ''' <summary>Returns the list of custom action names supported by this driver.</summary>
        ''' <value>An ArrayList of strings (SafeArray collection) containing the names of supported actions.</value>
        Public ReadOnly Property SupportedActions() As ArrayList Implements IDomeV2.SupportedActions
            Get
                TL.LogMessage("SupportedActions Get", "Returning empty arraylist")
                If debug = True Then
                    LogLine("SupportedActions Get Returning empty arraylist")
                End If
                Return New ArrayList()
            End Get
        End Property

        ''' <summary>Invokes the specified device-specific custom action.</summary>
        ''' <param name="ActionName">A well known name agreed by interested parties that represents the action to be carried out.</param>
        ''' <param name="ActionParameters">List of required parameters or an <see cref="String.Empty">Empty String</see> if none are required.</param>
        ''' <returns>A string response. The meaning of returned strings is set by the driver author.</returns>
        ''' <exception cref="ASCOM.ActionNotImplementedException">Throws this exception if no actions are suported.</exception>
        Public Function Action(ByVal ActionName As String, ByVal ActionParameters As String) As String Implements IDomeV2.Action
            If debug = True Then
                LogLine("Action " & ActionName & " is not supported by this driver")
            End If
            ' This always throws, whatever the name, which matches the empty list from
            ' SupportedActions.
            Throw New ActionNotImplementedException("Action " & ActionName & " is not supported by this driver")
        End Function

        ''' <summary>
        ''' Transmits an arbitrary string to the device and does not wait for a response.
        ''' Optionally, protocol framing characters may be added to the string before transmission.
        ''' </summary>
        ''' <param name="Command">The literal command string to be transmitted.</param>
        ''' <param name="Raw">
        ''' if set to <c>true</c> the string is transmitted 'as-is'.
        ''' If set to <c>false</c> then protocol framing characters may be added prior to transmission.
        ''' </param>
        ''' <exception cref="MethodNotImplementedException">Throws this exception to indicate that the device does not suport raw commands.</exception>
        Public Sub CommandBlind(ByVal Command As String, Optional ByVal Raw As Boolean = False) Implements IDomeV2.CommandBlind
            ' A disconnected caller gets NotConnectedException before any not-implemented
            ' exception.
            CheckConnected("CommandBlind")
            ' Call CommandString and return as soon as it finishes
            Me.CommandString(Command, Raw)
            If (debug = True) Then
                LogLine("MethodNotImplementedException CommandBlind")
            End If
            Throw New ASCOM.MethodNotImplementedException("CommandBlind")
        End Sub

        ''' <summary>
        ''' Transmits an arbitrary string to the device and waits for a boolean response.
        ''' Optionally, protocol framing characters may be added to the string before transmission.
        ''' </summary>
        ''' <param name="Command">The literal command string to be transmitted.</param>
        ''' <param name="Raw">
        ''' if set to <c>true</c> the string is transmitted 'as-is'.
        ''' If set to <c>false</c> then protocol framing characters may be added prior to transmission.
        ''' </param>
        ''' <returns>Returns the interpreted boolean response received from the device.</returns>
        ''' <exception cref="MethodNotImplementedException">Throws this exception to indicate that the device does not suport raw commands.</exception>
        Public Function CommandBool(ByVal Command As String, Optional ByVal Raw As Boolean = False) As Boolean Implements IDomeV2.CommandBool
            CheckConnected("CommandBool")
            CommandString(Command, Raw)
            If (debug = True) Then
                LogLine("MethodNotImplementedException CommandBool")
            End If
            Throw New ASCOM.MethodNotImplementedException("CommandBool")
        End Function

        ''' <summary>
        ''' Transmits an arbitrary string to the device and waits for a string response.
        ''' Optionally, protocol framing characters may be added to the string before transmission.
        ''' </summary>
        ''' <param name="Command">The literal command string to be transmitted.</param>
        ''' <param name="Raw">
        ''' if set to <c>true</c> the string is transmitted 'as-is'.
        ''' If set to <c>false</c> then protocol framing characters may be added prior to transmission.
        ''' </param>
        ''' <returns>
        ''' Returns the string response received from the device.
        ''' The string has been stripped of any enclosing protocol marker characters and is ready
        ''' to be parsed into its component data parts.
        ''' </returns>
        ''' <exception cref="MethodNotImplementedException">Throws this exception to indicate that the device does not suport raw commands.</exception>
        Public Function CommandString(ByVal Command As String, Optional ByVal Raw As Boolean = False) As String Implements IDomeV2.CommandString
            CheckConnected("CommandString")

            If (debug = True) Then
                LogLine("MethodNotImplementedException CommandString")
            End If
            Throw New ASCOM.MethodNotImplementedException("CommandString")
        End Function

        Public Property Connected() As Boolean Implements IDomeV2.Connected
            Get
                TL.LogMessage("Connected Get", IsConnected.ToString())
                If debug = True Then
                    LogLine("Connected Get " & IsConnected)
                End If
                Return IsConnected
            End Get
            Set(ByVal value As Boolean)
                If debug = True Then
                    LogLine("Connected Set" & value.ToString)
                End If
                TL.LogMessage("Connected Set", value.ToString())
                ' Setting the current value again does nothing, so a repeated connect does not
                ' register the pipes a second time.
                If value = IsConnected Then Exit Property


                If value Then
                    ' Connecting is refused while any process named exactly AppName is running, in
                    ' any session. connectedState stays False and no pipe is registered.
                    If (CheckIfRunning()) Then
                        System.Windows.Forms.MessageBox.Show("Cannot connect while main application software is running.", AppName, MessageBoxButtons.OK)
                        connectedState = False
                        Exit Property
                    End If
                    TL.LogMessage("Connected Set", "Connected")
                    If debug = True Then
                        LogLine("Connected Set")
                    End If


                    ' msgwnd holds the pipe handles and connection flags that every later read and
                    ' write uses.
                    msgwnd.Show()
                    ' Open device
                    ' ------------------------------------------------------------
                    ' How many outputs we are sending. Outputs numbering is 0-based. 
                    msgwnd._outputCount1 = 0

                    ' Set vendor ID and product ID of the device. 
                    msgwnd._vid1 = VendorID
                    msgwnd._pid1 = ProductID

                    ' Report ID and size of the 8-byte report
                    msgwnd._repID1 = 0
                    msgwnd._repSize1 = 8

                    ' Register interest for notifications from the application's Message Handler 
                    msgwnd._register1 = message.AHid_Register(msgwnd._OBS_OUT_PIPE, msgwnd._vid1, msgwnd._pid1, -1, msgwnd._repID1, msgwnd._repSize1, AHID_REP_TYPE_INT_OUT)
                    ' The debug and normal branches set the same flags; the debug one also logs
                    ' the AHid_Find result and the registration return value. A pipe is kept only
                    ' if AHid_Find returns AHID_OK. Otherwise it is deregistered and its handle
                    ' set to 0.
                    If debug = True Then
                        Dim x As Integer = message.AHid_Find(msgwnd._OBS_OUT_PIPE)
                        LogLine("OBS_OUT_PIPE = " & x)
                        LogLine("Register1 = " & msgwnd._register1)
                        If x = AHID_OK Then
                            msgwnd._connected1 = True
                            msgwnd._attached1 = True
                        Else
                            msgwnd._connected1 = False
                            msgwnd._attached1 = False
                            message.AHid_Deregister(msgwnd._OBS_OUT_PIPE)
                            msgwnd._OBS_OUT_PIPE = 0
                        End If
                    Else
                        If message.AHid_Find(msgwnd._OBS_OUT_PIPE) = AHID_OK Then
                            msgwnd._connected1 = True
                            msgwnd._attached1 = True
                        Else
                            msgwnd._connected1 = False
                            msgwnd._attached1 = False
                            message.AHid_Deregister(msgwnd._OBS_OUT_PIPE)
                            msgwnd._OBS_OUT_PIPE = 0
                        End If
                    End If

                    msgwnd._inputCount2 = 0
                    msgwnd._vid2 = VendorID
                    msgwnd._pid2 = ProductID
                    msgwnd._repID2 = 0
                    msgwnd._repSize2 = 8
                    ' The in pipe uses the same VID, PID, report ID 0 and 8-byte size as the out
                    ' pipe, but with the interrupt-in report type.
                    msgwnd._register2 = message.AHid_Register(msgwnd._OBS_IN_PIPE, msgwnd._vid2, msgwnd._pid2, -1, msgwnd._repID2, msgwnd._repSize2, AHID_REP_TYPE_INT_IN)
                    If debug = True Then
                        Dim x As Integer
                        x = message.AHid_Find(msgwnd._OBS_IN_PIPE)
                        LogLine("OBS_IN_PIPE = " & x)
                        LogLine("Register2 = " & msgwnd._register2)
                        If x = AHID_OK Then
                            msgwnd._connected2 = True
                            msgwnd._attached2 = True
                        Else
                            msgwnd._connected2 = False
                            msgwnd._attached2 = False
                            message.AHid_Deregister(msgwnd._OBS_IN_PIPE)
                            msgwnd._OBS_IN_PIPE = 0
                        End If
                    Else
                        If message.AHid_Find(msgwnd._OBS_IN_PIPE) = AHID_OK Then
                            msgwnd._connected2 = True
                            msgwnd._attached2 = True
                        Else
                            msgwnd._connected2 = False
                            msgwnd._attached2 = False
                            message.AHid_Deregister(msgwnd._OBS_IN_PIPE)
                            msgwnd._OBS_IN_PIPE = 0
                        End If
                    End If
                    ' Both pipes must be found. A controller that answers in only one direction
                    ' counts as absent, and connectedState stays False. The found pipe is released
                    ' and the window closed, and a new msgwnd stands ready for the next connect.
                    If msgwnd._connected1 = False Or msgwnd._connected2 = False Then
                        System.Windows.Forms.MessageBox.Show("No FensaNix Controller Detected.", AppName, MessageBoxButtons.OK)
                        connectedState = False
                        msgwnd.reallyclosing = True
                        message.AHid_Deregister(msgwnd._OBS_OUT_PIPE)
                        message.AHid_Deregister(msgwnd._OBS_IN_PIPE)
                        msgwnd.Close()
                        msgwnd = New message
                        Exit Property
                    End If

                    connectedState = True
                    ' A device change seen before this connect no longer counts against it.
                    msgwnd.disco = False
                    msgwnd.reallyclosing = False
                    msgwnd.tmrmessage.Start()
                Else
                    ' Teardown order is: the timer is stopped, the in pipe and then the out pipe
                    ' are deregistered, and the window is closed with reallyclosing set. A new
                    ' msgwnd then stands ready for Connected and the next connect.
                    connectedState = False
                    msgwnd.tmrmessage.Stop()

                    TL.LogMessage("Connected Set", "Disconnected")
                    If debug = True Then
                        LogLine("Connected Set Disconnected")
                    End If
                    msgwnd._connected2 = False
                    msgwnd._attached2 = False
                    message.AHid_Deregister(msgwnd._OBS_IN_PIPE)
                    msgwnd._OBS_IN_PIPE = 0
                    msgwnd._connected1 = False
                    msgwnd._attached1 = False
                    message.AHid_Deregister(msgwnd._OBS_OUT_PIPE)
                    msgwnd._OBS_OUT_PIPE = 0
                    msgwnd.reallyclosing = True
                    msgwnd.Close()
                    msgwnd = New message
                End If
            End Set
        End Property

        Public ReadOnly Property Description() As String Implements IDomeV2.Description
            Get
                Dim domedriverDescription As String = driverDescription   ' Get the device description 
                domedriverDescription = "ValdaniaRoof - ASCOM Driver"
                TL.LogMessage("Description Get", domedriverDescription)
                If debug = True Then
                    LogLine("Description Get " & domedriverDescription)
                End If
                Return domedriverDescription
            End Get
        End Property

        Public ReadOnly Property DriverInfo() As String Implements IDomeV2.DriverInfo
            Get
                Dim m_version As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version    ' Get the driver version 
                Dim s_domedriverInfo As String = "ValdaniaRoof - ASCOM Driver. Version: " & m_version.Major.ToString() & "." & m_version.Minor.ToString() 'Get the device info 
                TL.LogMessage("DriverInfo Get", s_domedriverInfo)
                If debug = True Then
                    LogLine("DriverInfo Get " & s_domedriverInfo)
                End If
                Return s_domedriverInfo
            End Get
        End Property

        Public ReadOnly Property DriverVersion() As String Implements IDomeV2.DriverVersion
            Get
                ' Get our own assembly and report its version number
                TL.LogMessage("DriverVersion Get", System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString(2))
                If debug = True Then
                    LogLine("DriverVersion Get" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString(2))
                End If
                Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString(2)
            End Get
        End Property

        Public ReadOnly Property InterfaceVersion() As Short Implements IDomeV2.InterfaceVersion
            Get
                TL.LogMessage("DriverVersion Get", System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString(2))
                If debug = True Then
                    LogLine("InterfaceVersion Get 2")
                End If
                TL.LogMessage("InterfaceVersion Get", "2")
                Return 2
            End Get
        End Property

        Public ReadOnly Property Name() As String Implements IDomeV2.Name
            Get
                Dim domedriverName As String = "ValdaniaRoof" 'Get the device Name
                TL.LogMessage("Name Get", domedriverName)
                If debug = True Then
                    LogLine("Name Get " & domedriverName)
                End If
                Return domedriverName
            End Get
        End Property

        ''' <summary>
        ''' Only the logger and utility objects are released here; the HID pipes and message window
        ''' are released by setting Connected to False. TL is Nothing after this, so no member that
        ''' logs can be called afterwards.
        ''' </summary>
        Public Sub Dispose() Implements IDomeV2.Dispose
            ' Clean up the tracelogger and util objects
            If debug = True Then
                LogLine("Dispose")
            End If
            TL.Enabled = False
            TL.Dispose()
            TL = Nothing
            utilities.Dispose()
            utilities = Nothing
            astroUtilities.Dispose()
            astroUtilities = Nothing
        End Sub
#End Region

#Region "IDome Implementation"
        ''' <summary>
        ''' Nothing here reaches the controller, so a roof or pier move already under way is not
        ''' stopped.
        ''' </summary>
        Public Sub AbortSlew() Implements IDomeV2.AbortSlew
            ' This is a mandatory parameter but we have no action to take in this simple driver
            If debug = True Then
                LogLine("Abort Slew")
            End If
            TL.LogMessage("AbortSlew", "Completed")
        End Sub

        Public ReadOnly Property Altitude() As Double Implements IDomeV2.Altitude
            Get
                TL.LogMessage("Altitude Get", "Not implemented")
                If debug = True Then
                    LogLine("Altitude Get Not implemented")
                End If
                Throw New ASCOM.PropertyNotImplementedException("Altitude", False)
            End Get
        End Property

        Public ReadOnly Property AtHome() As Boolean Implements IDomeV2.AtHome
            Get
                TL.LogMessage("AtHome", "Not implemented")
                If debug = True Then
                    LogLine("At Home Not implemented")
                End If
                Throw New ASCOM.PropertyNotImplementedException("AtHome", False)
            End Get
        End Property

        Public ReadOnly Property AtPark() As Boolean Implements IDomeV2.AtPark
            Get
                If debug = True Then
                    LogLine("AtPark Not implemented")
                End If
                TL.LogMessage("AtPark", "Not implemented")
                Throw New ASCOM.PropertyNotImplementedException("AtPark", False)
            End Get
        End Property

        Public ReadOnly Property Azimuth() As Double Implements IDomeV2.Azimuth
            Get
                If debug = True Then
                    LogLine("Azimute Not implemented")
                End If
                TL.LogMessage("Azimuth", "Not implemented")
                Throw New ASCOM.PropertyNotImplementedException("Azimuth", False)
            End Get
        End Property

        Public ReadOnly Property CanFindHome() As Boolean Implements IDomeV2.CanFindHome
            Get
                If debug = True Then
                    LogLine("Can Find Home False")
                End If
                TL.LogMessage("CanFindHome Get", False.ToString())
                Return False
            End Get
        End Property

        Public ReadOnly Property CanPark() As Boolean Implements IDomeV2.CanPark
            Get
                If debug = True Then
                    LogLine("CanPark get False")
                End If
                TL.LogMessage("CanPark Get", False.ToString())
                Return False
            End Get
        End Property

        Public ReadOnly Property CanSetAltitude() As Boolean Implements IDomeV2.CanSetAltitude
            Get
                If debug = True Then
                    LogLine("CanSetAltitude False")
                End If
                TL.LogMessage("CanSetAltitude Get", False.ToString())
                Return False
            End Get
        End Property

        Public ReadOnly Property CanSetAzimuth() As Boolean Implements IDomeV2.CanSetAzimuth
            Get
                If debug = True Then
                    LogLine("CanSetAzimute False")
                End If
                TL.LogMessage("CanSetAzimuth Get", False.ToString())
                Return False
            End Get
        End Property

        Public ReadOnly Property CanSetPark() As Boolean Implements IDomeV2.CanSetPark
            Get
                If debug = True Then
                    LogLine("CanSetPark Get False")
                End If
                TL.LogMessage("CanSetPark Get", False.ToString())
                Return False
            End Get
        End Property

        Public ReadOnly Property CanSetShutter() As Boolean Implements IDomeV2.CanSetShutter
            Get
                If debug = True Then
                    LogLine("Can Set Shutter Get True")
                End If
                TL.LogMessage("CanSetShutter Get", True.ToString())
                Return True
            End Get
        End Property

        Public ReadOnly Property CanSlave() As Boolean Implements IDomeV2.CanSlave
            Get
                If debug = True Then
                    LogLine("Can Slave Get True")
                End If
                TL.LogMessage("CanSlave Get", False.ToString())
                Return False
            End Get
        End Property

        Public ReadOnly Property CanSyncAzimuth() As Boolean Implements IDomeV2.CanSyncAzimuth
            Get
                If debug = True Then
                    LogLine("CanSyncAziGet False")
                End If
                TL.LogMessage("CanSyncAzimuth Get", False.ToString())
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Closes the roof. It optionally lowers the pier first. Then, only if the cached state
        ''' says open, it checks the safety sensors, sends the close command and waits for the
        ''' controller to report completion. When not connected it does nothing and raises no error.
        ''' </summary>
        Public Sub CloseShutter() Implements IDomeV2.CloseShutter
            If debug = True Then
                LogLine("Close Shutter Started")
            End If
            Dim BytesWritten As UInteger
            Dim ignoresafe1 As Boolean
            Dim ignoresafe2 As Boolean
            Dim safestate As Integer
            Dim BytesRead As UInteger


            If connectedState = True Then
                Dim driverProfile As New Profile()
                driverProfile.DeviceType = "Dome"
                inprogress = True
                ' The pier is lowered before the cached state is checked. It therefore runs even
                ' when the roof is already closed, and even if the sensor check below then throws.
                Using pierProfile As New Profile With {.DeviceType = "Dome"}

                    ' Lower Pier  
                    If pierProfile.GetValue(driverID, "LowerPier") = "True" Then
                        ' The profile string is converted to Integer implicitly. The registered
                        ' default "0" sends the stop right after the start, and a non-numeric
                        ' value throws InvalidCastException.
                        Dim lowersecs As Integer = pierProfile.GetValue(driverID, "LowerPierSecs")
                        If debug = True Then
                            LogLine("Lowersecs: " & lowersecs.ToString)
                            LogLine("Pier Lower Started")
                        End If
                        ' The message window's timer stays off for the whole pier move, including
                        ' the 4-second pause before the start command. It is restarted only after
                        ' the stop command is written.
                        msgwnd.tmrmessage.Stop()
                        msgwnd.tmrmessage.Enabled = False
                        System.Threading.Thread.Sleep(4000)
                        fillbuffer(50, 4, 0, 0, 0, 0)
                        msgwnd._write1 = message.AHid_Write(msgwnd._OBS_OUT_PIPE, BufferOut, msgwnd._repSize1, BytesWritten)
                        emptybuffer()
                        If debug = True Then
                            LogLine("Lower command written")
                        End If
                        ' This blocks the caller for lowersecs seconds, while DoEvents keeps
                        ' window messages flowing on this thread. Example: LowerPierSecs "30"
                        ' gives about 34 seconds from entry to the stop command.
                        For i As Integer = 1 To lowersecs
                            System.Threading.Thread.Sleep(1000)
                            Application.DoEvents()
                        Next i
                        If debug = True Then
                            LogLine("Delay Complete")
                            LogLine("Writing Pier Stop Command")
                        End If
                        ' No emptybuffer follows this write, so BufferOut still holds the stop
                        ' command until the next fillbuffer overwrites bytes 0 to 5.
                        fillbuffer(52, 4, 0, 0, 0, 0)
                        msgwnd._write1 = message.AHid_Write(msgwnd._OBS_OUT_PIPE, BufferOut, msgwnd._repSize1, BytesWritten)
                        msgwnd.tmrmessage.Enabled = True
                        msgwnd.tmrmessage.Start()
                        If debug = True Then
                            LogLine("Pier Stop Command Written")
                            LogLine("Pier Lower End")
                        End If
                    End If
                End Using

                ' Check If set  
                If driverProfile.GetValue(driverID, "Safe1") = "True" Then
                    ignoresafe1 = True
                Else
                    ignoresafe1 = False
                End If

                If driverProfile.GetValue(driverID, "Safe2") = "True" Then
                    ignoresafe2 = True
                Else
                    ignoresafe2 = False
                End If
                driverProfile.Dispose()

                ' This is decided from the cached state, not from the device.
                If domeShutterState = True Then
                    fillbuffer(72, 0, 0, 0, 0, 0)
                    msgwnd._write1 = message.AHid_Write(msgwnd._OBS_OUT_PIPE, BufferOut, msgwnd._repSize1, BytesWritten)
                    emptybuffer()
                    Thread.Sleep(100)
                    Dim echowait As Date = Date.Now.AddSeconds(1)
                    While (BufferIn8(0) <> 72) And Date.Now < echowait
                        message.AHid_Read(msgwnd._OBS_IN_PIPE, BufferIn8, 8, BytesRead)
                    End While
                    ' safestate only ever holds 1 or 2 here, and 2 means the move is refused.
                    ' No echo within a second refuses it. Otherwise each sensor is tested against
                    ' its Safe flag. With the flag "False", a 1 in that byte blocks the move. With
                    ' "True", a 0 blocks it. Any other byte value blocks nothing. Example: Safe1
                    ' "False" and Safe2 "True" with reply bytes 1 and 2 of 0 and 1 lets the close go
                    ' ahead, but 0 and 0 throws.
                    safestate = 1
                    If BufferIn8(0) <> 72 Then
                        safestate = 2
                    End If
                    If BufferIn8(1) = 1 Then
                        If ignoresafe1 = False Then
                            safestate = 2
                        End If
                    End If
                    If BufferIn8(2) = 1 Then
                        If ignoresafe2 = False Then
                            safestate = 2
                        End If
                    End If
                    If BufferIn8(1) = 0 Then
                        If ignoresafe1 = True Then
                            safestate = 2
                        End If
                    End If
                    If BufferIn8(2) = 0 Then
                        If ignoresafe2 = True Then
                            safestate = 2
                        End If
                    End If
                    emptybufferin()
                    ' inprogress is cleared before the refusal, so ShutterStatus stops reporting
                    ' moving. If the pier is configured, it has already been lowered by this
                    ' point.
                    If safestate = 2 Then
                        inprogress = False
                        Throw New InvalidOperationException
                    End If
                    fillbuffer(90, 0, 0, 0, 0, 0)
                    msgwnd.roofclose = 0
                    msgwnd._write1 = message.AHid_Write(msgwnd._OBS_OUT_PIPE, BufferOut, msgwnd._repSize1, BytesWritten)
                    emptybuffer()
                    Dim loopcont As Boolean
                    Dim loopiter As Integer
                    Dim loopnumber As Int64

                    loopcont = True
                    ' Here loopnumber drops by one per batch of 100 reads, so the limit is timeout
                    ' × 100 reads.
                    loopnumber = timeout

                    While (loopcont = True)
                        loopiter = 1
                        Do
                            message.AHid_Read(msgwnd._OBS_IN_PIPE, BufferIn8, 8, BytesRead)

                            ' A 38 ends the wait and the roof is marked closed. A 98, or
                            ' tmrobsbool being set, clears inprogress and returns at once, leaving
                            ' the cached state as it was. Running out of passes falls through and
                            ' marks the roof closed, the same as a 38.
                            If BufferIn8(1) = 38 Then
                                loopcont = False
                                Exit Do
                            ElseIf BufferIn8(1) = 98 Then
                                loopcont = False
                                inprogress = False
                                Return
                            ElseIf (msgwnd.tmrobsbool = True) Then
                                loopcont = False
                                inprogress = False
                                Return
                            End If
                            If loopnumber <= 0 Then
                                loopcont = False
                                Exit Do
                            End If

                            loopiter += 1
                        Loop Until loopiter > 100
                        loopnumber -= 1
                    End While
                    emptybufferin()
                    TL.LogMessage("CloseShutter", "Shutter has been closed")
                    If debug = True Then
                        LogLine("CloseShutter Complete")
                    End If
                    domeShutterState = False
                    inprogress = False
                Else
                    inprogress = False
                End If
            End If
        End Sub

        Public Sub FindHome() Implements IDomeV2.FindHome
            If debug = True Then
                LogLine("FindHome Not implemented")
            End If
            TL.LogMessage("FindHome", "Not implemented")
            Throw New ASCOM.MethodNotImplementedException("FindHome")
        End Sub

        ''' <summary>
        ''' Opens the roof. Only if the cached state says closed, it checks the safety sensors,
        ''' sends the open command, waits for completion and then optionally raises the pier. When
        ''' not connected it does nothing and raises no error.
        ''' </summary>
        Public Sub OpenShutter() Implements IDomeV2.OpenShutter
            If debug = True Then
                LogLine("Open Shutter Started")
            End If
            Dim BytesWritten As UInteger
            Dim ignoresafe1 As Boolean
            Dim ignoresafe2 As Boolean
            Dim safestate As Integer
            Dim BytesRead As UInteger

            If connectedState = True Then

                Dim driverProfile As New Profile() With {
                    .DeviceType = "Dome"
                }

                If driverProfile.GetValue(driverID, "Safe1") = "True" Then
                    ignoresafe1 = True
                Else
                    ignoresafe1 = False
                End If

                If driverProfile.GetValue(driverID, "Safe2") = "True" Then
                    ignoresafe2 = True
                Else
                    ignoresafe2 = False
                End If
                driverProfile.Dispose()

                inprogress = True           ' Dome is in Motion so ShutterState returns Moving 

                If domeShutterState = False Then
                    fillbuffer(72, 0, 0, 0, 0, 0)
                    msgwnd._write1 = message.AHid_Write(msgwnd._OBS_OUT_PIPE, BufferOut, msgwnd._repSize1, BytesWritten)
                    emptybuffer()
                    Thread.Sleep(100)

                    Dim echowait As Date = Date.Now.AddSeconds(1)
                    While (BufferIn8(0) <> 72) And Date.Now < echowait
                        message.AHid_Read(msgwnd._OBS_IN_PIPE, BufferIn8, 8, BytesRead)
                    End While
                    ' Same rule as in CloseShutter: no echo within a second refuses, a "False" Safe
                    ' flag refuses on a 1 in its byte, a "True" flag refuses on a 0.
                    safestate = 1
                    If BufferIn8(0) <> 72 Then
                        safestate = 2
                    End If
                    If BufferIn8(1) = 1 Then
                        If ignoresafe1 = False Then
                            safestate = 2
                        End If
                    End If
                    If BufferIn8(2) = 1 Then
                        If ignoresafe2 = False Then
                            safestate = 2
                        End If
                    End If
                    If BufferIn8(1) = 0 Then
                        If ignoresafe1 = True Then
                            safestate = 2
                        End If

                    End If
                    If BufferIn8(2) = 0 Then
                        If ignoresafe2 = True Then
                            safestate = 2
                        End If

                    End If
                    emptybufferin()

                    If safestate = 2 Then
                        inprogress = False
                        Throw New InvalidOperationException
                    End If

                    fillbuffer(80, 0, 0, 0, 0, 0)
                    msgwnd.roofclose = 0
                    msgwnd._write1 = message.AHid_Write(msgwnd._OBS_OUT_PIPE, BufferOut, msgwnd._repSize1, BytesWritten)
                    emptybuffer()

                    Dim loopcont As Boolean
                    Dim loopiter As Integer
                    Dim loopnumber As Int64
                    loopcont = True
                    ' Here loopnumber drops by one per read, so the limit is timeout reads in
                    ' total.
                    loopnumber = timeout


                    While (loopcont = True)
                        loopiter = 1
                        Do
                            message.AHid_Read(msgwnd._OBS_IN_PIPE, BufferIn8, 8, BytesRead)

                            ' A 37 ends the wait. A 98 clears inprogress and returns at once, with
                            ' the pier not raised and the cached state unchanged. Running out of
                            ' passes carries on as if the open had completed.
                            If BufferIn8(1) = 37 Then
                                loopcont = False
                                Exit Do
                            ElseIf BufferIn8(1) = 98 Then
                                loopcont = False
                                inprogress = False
                                Return
                            End If
                            loopnumber = loopnumber - 1
                            If loopnumber <= 0 Then
                                loopcont = False
                                Exit Do
                            End If
                            loopiter += 1
                        Loop Until loopiter > 100
                    End While
                    emptybufferin()

                    'Raise Applicable Pier
                    Using pierProfile As New Profile With {.DeviceType = "Dome"}

                        ' Raise Pier
                        If pierProfile.GetValue(driverID, "RaisePier") = "True" Then
                            ' The pier is raised only after the open wait loop ends, never on the
                            ' refusal or 98 paths. RaisePierSecs follows the same conversion rule
                            ' as LowerPierSecs.
                            Dim raisesecs As Integer = pierProfile.GetValue(driverID, "RaisePierSecs")
                            If debug = True Then
                                LogLine("Raise Pier Started")
                            End If
                            ' This is the same sequence as the pier lowering in CloseShutter: a
                            ' 4-second pause, the start command, raisesecs seconds of DoEvents,
                            ' then the stop command, with 3 instead of 4 as the second byte.
                            msgwnd.tmrmessage.Stop()
                            msgwnd.tmrmessage.Enabled = False
                            System.Threading.Thread.Sleep(4000)
                            fillbuffer(50, 3, 0, 0, 0, 0)
                            msgwnd._write1 = message.AHid_Write(msgwnd._OBS_OUT_PIPE, BufferOut, msgwnd._repSize1, BytesWritten)
                            emptybuffer()
                            If debug = True Then
                                LogLine("Raise Pier Command Sent")
                            End If
                            For i As Integer = 1 To raisesecs
                                System.Threading.Thread.Sleep(1000)
                                Application.DoEvents()
                            Next i
                            fillbuffer(52, 3, 0, 0, 0, 0)
                            msgwnd._write1 = message.AHid_Write(msgwnd._OBS_OUT_PIPE, BufferOut, msgwnd._repSize1, BytesWritten)
                            msgwnd.tmrmessage.Enabled = True
                            msgwnd.tmrmessage.Start()
                            If debug = True Then
                                LogLine("Raise Pier Finished")
                            End If
                        End If
                    End Using

                    ' inprogress is cleared only after the pier sequence, so ShutterStatus reports
                    ' moving throughout it.
                    inprogress = False
                    TL.LogMessage("OpenShutter", "Shutter has been Opened")
                    If debug = True Then
                        LogLine("OpenShutter Complete")
                    End If
                    domeShutterState = True
                Else
                    inprogress = False
                End If
            End If
        End Sub

        Public Sub Park() Implements IDomeV2.Park
            If debug = True Then
                LogLine("Park Not implemented")
            End If
            TL.LogMessage("Park", "Not implemented")
            Throw New ASCOM.MethodNotImplementedException("Park")
        End Sub

        Public Sub SetPark() Implements IDomeV2.SetPark
            If debug = True Then
                LogLine("SetPark Not Implemented")
            End If
            TL.LogMessage("SetPark", "Not implemented")
            Throw New ASCOM.MethodNotImplementedException("SetPark")
        End Sub

        ''' <summary>
        ''' While an open or close is in progress this reports moving without touching the device.
        ''' Otherwise it asks the controller for status and, on a reply, updates the cached state
        ''' and the window's lamps. If no echo arrives within 1000 reads, the cached state is
        ''' returned. When not connected, it throws NotConnectedException.
        ''' </summary>
        Public ReadOnly Property ShutterStatus() As ASCOM.DeviceInterface.ShutterState Implements IDomeV2.ShutterStatus
            Get
                ' roofstate holds 1 for closed and 2 for open.
                Dim roofstate As Integer
                Dim loopcont As Boolean = True
                Dim BytesWritten As UInteger
                Dim BytesRead As UInteger
                Dim loopint As Int64

                CheckConnected("ShutterStatus")
                If connectedState = True Then
                    If inprogress = True Then
                        ShutterStatus = ASCOM.DeviceInterface.ShutterState.shutterMoving
                    Else
                        If inprogress = False Then
                            fillbuffer(71, 0, 0, 0, 0, 0)
                            msgwnd._write1 = message.AHid_Write(msgwnd._OBS_OUT_PIPE, BufferOut, msgwnd._repSize1, BytesWritten)
                            emptybuffer()

                            ' This allows up to 1000 read attempts. If loopcont is False after the
                            ' loop, no echo arrived and the cached state is used instead.
                            loopint = 1000
                            loopcont = True
                            While (BufferIn8(0) <> 71)
                                message.AHid_Read(msgwnd._OBS_IN_PIPE, BufferIn8, msgwnd._repSize2, BytesRead)
                                loopint = loopint - 1
                                If loopint <= 0 Then
                                    loopcont = False
                                    Exit While
                                End If
                            End While

                            If loopcont = False Then
                                If domeShutterState = True Then
                                    ShutterStatus = ASCOM.DeviceInterface.ShutterState.shutterOpen
                                ElseIf domeShutterState = False Then
                                    ShutterStatus = ASCOM.DeviceInterface.ShutterState.shutterClosed
                                End If
                            Else
                                ' A 1 in byte 1 means closed and anything else means open. The
                                ' lamps swap colour to match, with green on the active state.
                                If BufferIn8(1) = 1 Then
                                    roofstate = 1
                                    msgwnd.lblOpen.BackColor = Color.DarkRed
                                    msgwnd.LblClose.BackColor = Color.Green
                                Else
                                    roofstate = 2
                                    msgwnd.lblOpen.BackColor = Color.Green
                                    msgwnd.LblClose.BackColor = Color.DarkRed
                                End If
                                ' The reply is cleared so the next status wait cannot end on this
                                ' reply's echo.
                                emptybufferin()

                                lastdomestate = domeShutterState

                                If roofstate = 2 Then
                                    TL.LogMessage("ShutterStatus", ASCOM.DeviceInterface.ShutterState.shutterOpen.ToString)
                                    If debug = True Then
                                        LogLine("ShutterStatus Open")
                                    End If
                                    domeShutterState = True
                                    ShutterStatus = ASCOM.DeviceInterface.ShutterState.shutterOpen
                                Else ' roofstate = 1, closed
                                    TL.LogMessage("ShutterStatus", ASCOM.DeviceInterface.ShutterState.shutterClosed.ToString)
                                    If debug = True Then
                                        LogLine("ShutterStatus Closed")
                                    End If
                                    domeShutterState = False
                                    ShutterStatus = ASCOM.DeviceInterface.ShutterState.shutterClosed
                                End If
                            End If
                        End If
                    End If
                End If
            End Get
        End Property

        Public Property Slaved() As Boolean Implements IDomeV2.Slaved
            Get
                TL.LogMessage("Slaved Get", False.ToString())
                If debug = True Then
                    LogLine("Slaved Get " & False.ToString)
                End If
                Return False
            End Get
            Set(ByVal value As Boolean)
                TL.LogMessage("Slaved Set", "not implemented")
                If debug = True Then
                    LogLine("Slaved Get not implemented")
                End If
                Throw New ASCOM.PropertyNotImplementedException("Slaved", True)
            End Set
        End Property

        Public Sub SlewToAltitude(ByVal Altitude As Double) Implements IDomeV2.SlewToAltitude
            TL.LogMessage("SlewToAltitude", "Not implemented")
            If debug = True Then
                LogLine("SlewToAltitude Not Implemented")
            End If
            Throw New ASCOM.MethodNotImplementedException("SlewToAltitude")
        End Sub

        Public Sub SlewToAzimuth(ByVal Azimuth As Double) Implements IDomeV2.SlewToAzimuth
            If debug = True Then
                LogLine("SlewToAzimuth Not Implemented")
            End If
            TL.LogMessage("SlewToAzimuth", "Not implemented")
            Throw New ASCOM.MethodNotImplementedException("SlewToAzimuth")
        End Sub

        Public ReadOnly Property Slewing() As Boolean Implements IDomeV2.Slewing
            Get
                TL.LogMessage("Slewing Get", False.ToString())
                If debug = True Then
                    LogLine("Slewing Get False")
                End If
                Return False
            End Get
        End Property

        Public Sub SyncToAzimuth(ByVal Azimuth As Double) Implements IDomeV2.SyncToAzimuth
            TL.LogMessage("SyncToAzimuth", "Not implemented")
            If debug = True Then
                LogLine("SyncToAzimuth Not Implemented")
            End If
            Throw New ASCOM.MethodNotImplementedException("SyncToAzimuth")
        End Sub
#End Region

        '
        ' Public access to shared resources
        '

#Region "Shared resources"

        ''' <summary>Entry point to register this class</summary>
        Private Shared Sub RegUnregASCOM(bRegister As Boolean)
            Using driverProfile As New Profile With {.DeviceType = "Dome"}

                If bRegister Then 'Registration code 

                    driverProfile.Register(driverID, driverDescription)


                    ' Remember last roof state and create default settings
                    If driverProfile.GetValue(driverID, "DomeState") = Nothing Then
                        driverProfile.CreateSubKey(driverID, "DomeState")
                        driverProfile.WriteValue(driverID, "DomeState", "False")
                    End If
                    If driverProfile.GetValue(driverID, "Safe1") = Nothing Then
                        driverProfile.CreateSubKey(driverID, "Safe1")
                        driverProfile.WriteValue(driverID, "Safe1", "False")
                    End If
                    If driverProfile.GetValue(driverID, "Safe2") = Nothing Then
                        driverProfile.CreateSubKey(driverID, "Safe2")
                        driverProfile.WriteValue(driverID, "Safe2", "False")
                    End If
                    If driverProfile.GetValue(driverID, "Alarm1") = Nothing Then
                        driverProfile.CreateSubKey(driverID, "Alarm1")
                        driverProfile.WriteValue(driverID, "Alarm1", "False")
                    End If
                    If driverProfile.GetValue(driverID, "Alarm2") = Nothing Then
                        driverProfile.CreateSubKey(driverID, "Alarm2")
                        driverProfile.WriteValue(driverID, "Alarm2", "False")
                    End If
                    If driverProfile.GetValue(driverID, "RaisePier") = Nothing Then
                        driverProfile.CreateSubKey(driverID, "RaisePier")
                        driverProfile.WriteValue(driverID, "RaisePier", "False")
                    End If
                    If driverProfile.GetValue(driverID, "LowerPier") = Nothing Then
                        driverProfile.CreateSubKey(driverID, "LowerPier")
                        driverProfile.WriteValue(driverID, "LowerPier", "False")
                    End If
                    If driverProfile.GetValue(driverID, "RaisePierSecs") = Nothing Then
                        driverProfile.CreateSubKey(driverID, "RaisePierSecs")
                        driverProfile.WriteValue(driverID, "RaisePierSecs", "0")
                    End If
                    If driverProfile.GetValue(driverID, "LowerPierSecs") = Nothing Then
                        driverProfile.CreateSubKey(driverID, "LowerPierSecs")
                        driverProfile.WriteValue(driverID, "LowerPierSecs", "0")
                    End If

                Else
                    driverProfile.Unregister(driverID)

                End If
            End Using

        End Sub

        ''' <summary>
        ''' COM registration runs these two methods, and both delegate to RegUnregASCOM.
        ''' </summary>
        <ComRegisterFunction()> _
        Public Shared Sub RegisterASCOM(ByVal T As Type)
            RegUnregASCOM(True)
        End Sub

        <ComUnregisterFunction()> _
        Public Shared Sub UnregisterASCOM(ByVal T As Type)
            RegUnregASCOM(False)
        End Sub

        ''' <summary>
        ''' Once the message window sets disco, connectedState is forced False. It stays False until
        ''' a later connect succeeds.
        ''' </summary>
        Private ReadOnly Property IsConnected() As Boolean
            Get
                If msgwnd.disco = True Then
                    connectedState = False
                End If
                If debug = True Then
                    LogLine("ISConnected " & connectedState)
                End If
                Return connectedState
            End Get
        End Property

        ''' <summary>
        ''' Use this function to throw an exception if we aren't connected to the hardware
        ''' </summary>
        ''' <param name="message"></param>
        ''' <remarks></remarks>
        Private Sub CheckConnected(ByVal message As String)
            If Not IsConnected Then
                If debug = True Then
                    LogLine("CheckConnected ")
                End If
                Throw New NotConnectedException(message)
            End If
        End Sub


        ''' <summary>
        ''' Read the device configuration from the ASCOM Profile store
        ''' </summary>
        Friend Sub ReadProfile()
            ' Missing values fall back to the defaults "False" and "COM1".
            Using driverProfile As New Profile()
                driverProfile.DeviceType = "Dome"
                traceState = Convert.ToBoolean(driverProfile.GetValue(driverID, traceStateProfileName, String.Empty, traceStateDefault))
                comPort = driverProfile.GetValue(driverID, comPortProfileName, String.Empty, comPortDefault)
            End Using
        End Sub

        ''' <summary>
        ''' Write the device configuration to the  ASCOM  Profile store
        ''' </summary>
        Friend Sub WriteProfile()
            Using driverProfile As New Profile()
                driverProfile.DeviceType = "Dome"
                driverProfile.WriteValue(driverID, traceStateProfileName, traceState.ToString())
                driverProfile.WriteValue(driverID, comPortProfileName, comPort.ToString())
            End Using
        End Sub

#End Region

        ''' <summary>
        ''' Omitted arguments default to 0. Only bytes 0 to 5 are set, and nothing in this class
        ''' sets bytes 6 to 8 to a non-zero value. The return value is always True.
        ''' </summary>
        Private Function fillbuffer(ByVal b1 As Byte, Optional ByVal b2 As Byte = Nothing,
                            Optional ByVal b3 As Byte = Nothing, Optional ByVal b4 As Byte = Nothing,
                            Optional ByVal b5 As Byte = Nothing, Optional ByVal b6 As Byte = Nothing) As Boolean

            BufferOut(0) = b1
            BufferOut(1) = b2
            BufferOut(2) = b3
            BufferOut(3) = b4
            BufferOut(4) = b5
            BufferOut(5) = b6
            Return True
        End Function

        ''' <summary>
        ''' Bytes 0 to 6 are cleared after each write, so the next command starts from zeros.
        ''' </summary>
        Private Sub emptybuffer()
            BufferOut(0) = 0
            BufferOut(1) = 0
            BufferOut(2) = 0
            BufferOut(3) = 0
            BufferOut(4) = 0
            BufferOut(5) = 0
            BufferOut(6) = 0
        End Sub

        ''' <summary>
        ''' All eight bytes a read can fill are cleared, including index 0, which the echo waits
        ''' test.
        ''' </summary>
        Private Sub emptybufferin()
            BufferIn8(0) = 0
            BufferIn8(1) = 0
            BufferIn8(2) = 0
            BufferIn8(3) = 0
            BufferIn8(4) = 0
            BufferIn8(5) = 0
            BufferIn8(6) = 0
            BufferIn8(7) = 0
        End Sub

        ''' <summary>
        ''' Each call appends to a fixed path. File.Open in Append mode creates the file if it is
        ''' missing but throws when the folder does not exist, and the File.Exists result is
        ''' discarded. WriteLine plus vbCrLf leaves a blank line after each entry.
        ''' </summary>
        Private Sub LogLine(text As String)
            Dim path As String = "C:\logrmp\logfile.txt"

            File.Exists(path)
            ' This text is always added, making the file longer over time
            ' if it is not deleted.
            Using sw As StreamWriter = New StreamWriter(File.Open(path, FileMode.Append))
                sw.WriteLine(DateTime.Now & " " & text & vbCrLf)
            End Using

        End Sub

        ''' <summary>
        ''' The process name is matched exactly, without the .exe extension, across all sessions.
        ''' </summary>
        Private Function CheckIfRunning() As Boolean
            p = Process.GetProcessesByName(AppName)
            If p.Length > 0 Then
                CheckIfRunning = True
            Else
                CheckIfRunning = False
            End If
            Return CheckIfRunning

        End Function
    End Class

End Namespace
