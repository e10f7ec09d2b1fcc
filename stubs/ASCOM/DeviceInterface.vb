' Stand-in for the ASCOM Platform's device interfaces (ASCOM.DeviceInterface): the Dome interface that
' the FensaNix driver implements, and the shutter states it reports.
Namespace ASCOM.DeviceInterface

    ''' <summary>
    ''' The ASCOM Platform's ShutterState has shutterOpen, shutterClosed, shutterOpening,
    ''' shutterClosing and shutterError; this stub has a single shutterMoving in place of both
    ''' moving states, and no error state.
    ''' </summary>
    Public Enum ShutterState
        shutterOpen
        shutterClosed
        shutterMoving
    End Enum

    Public Interface IDomeV2
        Sub SetupDialog()
        ReadOnly Property SupportedActions As ArrayList
        Function Action(ActionName As String, ActionParameters As String) As String
        Sub CommandBlind(Command As String, Optional Raw As Boolean = False)
        Function CommandBool(Command As String, Optional Raw As Boolean = False) As Boolean
        Function CommandString(Command As String, Optional Raw As Boolean = False) As String
        Property Connected As Boolean
        ReadOnly Property Description As String
        ReadOnly Property DriverInfo As String
        ReadOnly Property DriverVersion As String
        ReadOnly Property InterfaceVersion As Short
        ReadOnly Property Name As String
        Sub Dispose()
        Sub AbortSlew()
        ReadOnly Property Altitude As Double
        ReadOnly Property AtHome As Boolean
        ReadOnly Property AtPark As Boolean
        ReadOnly Property Azimuth As Double
        ReadOnly Property CanFindHome As Boolean
        ReadOnly Property CanPark As Boolean
        ReadOnly Property CanSetAltitude As Boolean
        ReadOnly Property CanSetAzimuth As Boolean
        ReadOnly Property CanSetPark As Boolean
        ReadOnly Property CanSetShutter As Boolean
        ReadOnly Property CanSlave As Boolean
        ReadOnly Property CanSyncAzimuth As Boolean
        Sub CloseShutter()
        Sub FindHome()
        Sub OpenShutter()
        Sub Park()
        Sub SetPark()
        ReadOnly Property ShutterStatus As ShutterState
        Property Slaved As Boolean
        Sub SlewToAltitude(Altitude As Double)
        Sub SlewToAzimuth(Azimuth As Double)
        ReadOnly Property Slewing As Boolean
        Sub SyncToAzimuth(Azimuth As Double)
    End Interface

End Namespace
