' Stand-in for the ASCOM Platform's Profile (ASCOM.Utilities), the store through which drivers and
' astronomy programs share their settings. It keeps them in plain text files that every process shares:
' a registered driver is the file <root>/<DeviceType>/<ProgID>, one name=value a line, where <root> is
' the folder named by the environment variable ASCOM_PROFILE, else ~/.ascom. The description given to
' Register is the value with the empty name; a subkey's values are named subkey\name.
Namespace ASCOM.Utilities

    Public Class Profile
        Implements IDisposable

        Public Property DeviceType As String = "Telescope"

        Friend Shared ReadOnly Property Root As String
            Get
                Dim folder As String = Environment.GetEnvironmentVariable("ASCOM_PROFILE")
                If String.IsNullOrEmpty(folder) Then
                    folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".ascom")
                End If
                Return folder
            End Get
        End Property

        Friend Function DriverFile(driverID As String) As String
            Return Path.Combine(Root, DeviceType, driverID)
        End Function

        Public Function GetValue(driverID As String, name As String) As String
            Return GetValue(driverID, name, String.Empty, String.Empty)
        End Function

        Public Function GetValue(driverID As String, name As String, subKey As String, defaultValue As String) As String
            Dim value As String = Nothing
            If ReadValues(driverID).TryGetValue(ValueName(name, subKey), value) Then
                Return value
            End If
            Return defaultValue
        End Function

        Public Sub WriteValue(driverID As String, name As String, value As String)
            Dim values As Dictionary(Of String, String) = ReadValues(driverID)
            values(name) = value
            SaveValues(driverID, values)
        End Sub

        ''' <summary>
        ''' A subkey lives only in the names of its values, so an empty one needs the driver's file alone.
        ''' </summary>
        Public Sub CreateSubKey(driverID As String, subKey As String)
            SaveValues(driverID, ReadValues(driverID))
        End Sub

        Public Sub Register(driverID As String, descriptiveName As String)
            WriteValue(driverID, String.Empty, descriptiveName)
        End Sub

        Public Sub Unregister(driverID As String)
            File.Delete(DriverFile(driverID))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Shared Function ValueName(name As String, subKey As String) As String
            If String.IsNullOrEmpty(subKey) Then
                Return name
            End If
            Return subKey & "\" & name
        End Function

        Private Function ReadValues(driverID As String) As Dictionary(Of String, String)
            Dim values As New Dictionary(Of String, String)
            Dim fileName As String = DriverFile(driverID)
            If File.Exists(fileName) Then
                For Each line As String In File.ReadAllLines(fileName)
                    Dim equals As Integer = line.IndexOf("="c)
                    If equals >= 0 Then
                        values(line.Substring(0, equals).Trim()) = line.Substring(equals + 1).Trim()
                    End If
                Next
            End If
            Return values
        End Function

        Private Sub SaveValues(driverID As String, values As Dictionary(Of String, String))
            Dim fileName As String = DriverFile(driverID)
            Directory.CreateDirectory(Path.GetDirectoryName(fileName))
            File.WriteAllLines(fileName, values.Select(Function(pair) pair.Key & "=" & pair.Value))
        End Sub

    End Class

End Namespace
