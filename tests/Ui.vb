Imports System.Collections.Concurrent
Imports System.IO
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the program's windows for the tests on one UI thread, with the AHid stand-in's controller
''' file, the ASCOM stand-in's profile and My.Settings in a temporary folder, and answers the dialogs
''' that the code shows, keeping their texts in Shown.
''' </summary>
Public Module Ui

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "fensanix-tests-" & Process.GetCurrentProcess().Id)
    Public ReadOnly DeviceFile As String = Path.Combine(Folder, "controller")
    Public ReadOnly ProfileFolder As String = Path.Combine(Folder, "profile")
    Public ReadOnly Shown As New List(Of String)
    ''' <summary>Called for each dialog; returns True when it has answered the dialog itself.</summary>
    Public Answer As Func(Of Form, Boolean)

    Private ReadOnly work As New BlockingCollection(Of Action)
    Private answering As Boolean

    Sub New()
        Directory.CreateDirectory(Folder)
        Environment.SetEnvironmentVariable("AHID_DEVICE", DeviceFile)
        Environment.SetEnvironmentVariable("ASCOM_PROFILE", ProfileFolder)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Folder, "settings"))
        Dim output As String = Path.GetDirectoryName(GetType(Ui).Assembly.Location)
        Environment.CurrentDirectory = output
        ' The program loads AHid from x64 beside the exe that runs it, here the test host.
        Dim hostCopy As String = Path.Combine(Application.StartupPath, "x64", "AHid.dll")
        Directory.CreateDirectory(Path.GetDirectoryName(hostCopy))
        File.Copy(Path.Combine(output, "x64", "AHid.dll"), hostCopy, True)
        Dim thread As New Thread(AddressOf Serve) With {.IsBackground = True}
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
    End Sub

    Private Sub Serve()
        Dim watcher As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler watcher.Tick, AddressOf AnswerDialogs
        watcher.Start()
        For Each action As Action In work.GetConsumingEnumerable()
            action()
        Next
    End Sub

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        If answering Then
            Return
        End If
        answering = True
        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToList()
            Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Shown.Add(If(text Is Nothing, dialog.Text, CStr(text.GetValue(dialog))))
            If Answer Is Nothing OrElse Not Answer(dialog) Then
                dialog.Close()
            End If
        Next
        answering = False
    End Sub

    ''' <summary>Starts the action on the UI thread.</summary>
    Public Function Start(action As Action) As Task
        Dim finished As New TaskCompletionSource(Of Boolean)
        work.Add(Sub()
                     Try
                         action()
                         finished.SetResult(True)
                     Catch failure As Exception
                         finished.SetException(failure)
                     End Try
                 End Sub)
        Return finished.Task
    End Function

    ''' <summary>
    ''' Runs the action on the UI thread, with no controller plugged in and an empty profile, waits for
    ''' it and closes the windows that it leaves open.
    ''' </summary>
    Public Sub Run(action As Action)
        Shown.Clear()
        Answer = Nothing
        Unplug()
        If Directory.Exists(ProfileFolder) Then
            Directory.Delete(ProfileFolder, True)
        End If
        Try
            Finish(Start(action))
        Finally
            Finish(Start(Sub() Application.OpenForms.Cast(Of Form)().ToList().ForEach(Sub(form) form.Dispose())))
        End Try
    End Sub

    Public Sub Finish(task As Task)
        If Task.WhenAny(task, Task.Delay(TimeSpan.FromMinutes(2))).Result IsNot task Then
            Throw New TimeoutException("The UI thread did not finish in time")
        End If
        task.GetAwaiter().GetResult()
    End Sub

    ''' <summary>Pumps window messages until the condition holds.</summary>
    Public Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Double = 10)
        Dim until As Date = Date.Now.AddSeconds(seconds)
        While Not condition()
            If Date.Now > until Then
                Throw New TimeoutException("Still waiting after " & seconds & " s")
            End If
            Application.DoEvents()
            Thread.Sleep(5)
        End While
    End Sub

    Public Sub Pump(seconds As Double)
        Dim until As Date = Date.Now.AddSeconds(seconds)
        WaitFor(Function() Date.Now > until, seconds + 1)
    End Sub

    ''' <summary>Plugs in the controller with this state (see stubs/AHid/ahid.c).</summary>
    Public Sub Plug(Optional roof As String = "closed", Optional inputs As String = "0000", Optional config As String = "0000")
        WriteDevice({"attached=1", "roof=" & roof, "inputs=" & inputs, "config=" & config, "relays=000", "manual=0", "travel=600"})
    End Sub

    ''' <summary>Writes the state file whole, as the stand-in does, so that it is never read half written.</summary>
    Private Sub WriteDevice(lines As String())
        File.WriteAllLines(DeviceFile & ".new", lines)
        If File.Exists(DeviceFile) Then
            File.Replace(DeviceFile & ".new", DeviceFile, Nothing)
        Else
            File.Move(DeviceFile & ".new", DeviceFile)
        End If
    End Sub

    Public Sub Unplug()
        File.Delete(DeviceFile)
    End Sub

    Public Function State(key As String) As String
        Return File.ReadAllLines(DeviceFile).First(Function(line) line.StartsWith(key & "=")).Substring(key.Length + 1)
    End Function

    Public Sub SetState(key As String, value As String)
        WriteDevice(File.ReadAllLines(DeviceFile).Select(Function(line) If(line.StartsWith(key & "="), key & "=" & value, line)).ToArray())
    End Sub

    ''' <summary>A control, timer or field of a form, found by its name.</summary>
    Public Function Part(Of T)(owner As Object, name As String) As T
        Dim form As Form = TryCast(owner, Form)
        Dim found As Control() = If(form Is Nothing, {}, form.Controls.Find(name, True))
        If found.Length > 0 Then
            Return CType(CObj(found(0)), T)
        End If
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim field As FieldInfo = owner.GetType().GetField(name, flags)
        If field Is Nothing Then
            field = owner.GetType().GetField("_" & name, flags)
        End If
        Return CType(field.GetValue(owner), T)
    End Function

    ''' <summary>The program's My.Settings.</summary>
    Public Function Settings() As Configuration.ApplicationSettingsBase
        Return CType(GetType(FensaNix.Form1).Assembly.GetType("My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
    End Function

    ''' <summary>Presses or releases the mouse on a control, as the user does.</summary>
    Public Sub Mouse(target As Control, down As Boolean)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)
        GetType(Control).GetMethod(If(down, "OnMouseDown", "OnMouseUp"), BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub

End Module
