' Stand-in for the ASCOM Platform's DriverAccess.Telescope. The telescope is a device, so this is a
' plain mount that starts parked and parks or unparks at once. Like a missing driver, it refuses a
' ProgID that the Profile does not hold as a Telescope.
Imports ASCOM.Utilities

Namespace ASCOM.DriverAccess

    Public Class Telescope
        Implements IDisposable

        Public Sub New(telescopeId As String)
            If Not File.Exists(New Profile With {.DeviceType = "Telescope"}.DriverFile(telescopeId)) Then
                Throw New Exception("No Telescope driver is registered as " & telescopeId)
            End If
        End Sub

        Public Property Connected As Boolean

        Public ReadOnly Property CanPark As Boolean = True

        Public ReadOnly Property AtPark As Boolean = True

        Public Sub Park()
            _AtPark = True
        End Sub

        Public Sub Unpark()
            _AtPark = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
