Imports System.Reflection
Imports ASCOM.DeviceInterface

''' <summary>
''' An example host for the FensaNix Dome driver, doing an astronomy program's part: it registers the
''' driver as its installer would, creates it and runs the steps named on its command line in order
''' through IDomeV2, printing what the driver answers or the exception it throws. Between steps it pumps
''' window messages, so that the driver's tray window lives. Steps: register, unregister, setup,
''' connect, disconnect, status, open, close, wait (three seconds), or any IDomeV2 member by name.
''' Run it in its build folder, which holds Common Files/ASCOM/Dome/x64/AHid.dll.
''' </summary>
Module Program

    <STAThread>
    Sub Main(steps As String())
        ASCOM.FensaNix.Dome.RegisterASCOM(GetType(ASCOM.FensaNix.Dome))
        Dim dome As IDomeV2 = New ASCOM.FensaNix.Dome()
        For Each stepName As String In steps
            Console.WriteLine(stepName & ": " & RunStep(dome, stepName))
            Pump(0.5)
        Next
        dome.Dispose()
    End Sub

    Private Function RunStep(dome As IDomeV2, stepName As String) As String
        Try
            Select Case stepName
                Case "register"
                    ASCOM.FensaNix.Dome.RegisterASCOM(GetType(ASCOM.FensaNix.Dome))
                    Return "done"
                Case "unregister"
                    ASCOM.FensaNix.Dome.UnregisterASCOM(GetType(ASCOM.FensaNix.Dome))
                    Return "done"
                Case "setup"
                    dome.SetupDialog()
                    Return "done"
                Case "connect", "disconnect"
                    dome.Connected = (stepName = "connect")
                    Return "Connected = " & dome.Connected
                Case "status"
                    Return dome.ShutterStatus.ToString()
                Case "open"
                    dome.OpenShutter()
                    Return "done"
                Case "close"
                    dome.CloseShutter()
                    Return "done"
                Case "wait"
                    Pump(3)
                    Return "done"
            End Select
            Dim member As PropertyInfo = GetType(IDomeV2).GetProperty(stepName)
            If member IsNot Nothing Then
                Return Describe(member.GetValue(dome))
            End If
            Dim method As MethodInfo = GetType(IDomeV2).GetMethod(stepName)
            If method Is Nothing Then
                Return "no such step"
            End If
            Dim arguments As Object() = method.GetParameters().Select(Function(p) If(p.ParameterType Is GetType(String), "", Activator.CreateInstance(p.ParameterType))).ToArray()
            Return Describe(method.Invoke(dome, arguments))
        Catch thrown As TargetInvocationException
            Return thrown.InnerException.GetType().FullName & ": " & thrown.InnerException.Message
        Catch thrown As Exception
            Return thrown.GetType().FullName & ": " & thrown.Message
        End Try
    End Function

    Private Function Describe(answer As Object) As String
        If answer Is Nothing Then
            Return "done"
        ElseIf TypeOf answer Is ArrayList Then
            Return "[" & String.Join(", ", CType(answer, ArrayList).ToArray()) & "]"
        End If
        Return answer.ToString()
    End Function

    Private Sub Pump(seconds As Double)
        Dim until As Date = Date.Now.AddSeconds(seconds)
        While Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

End Module
