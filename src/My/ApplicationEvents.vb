Namespace My

    Partial Friend Class MyApplication

        'Closing the main form posts the quit message to its window, and under Mono a DoEvents loop that
        'runs at that moment, as Form1's polls and waits do, takes that message and drops it; so once the
        'main form has closed, the run is ended from the message loop.
        Private Sub MyApplication_Startup(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            AddHandler Global.System.Windows.Forms.Application.Idle,
                Sub()
                    If Me.MainForm IsNot Nothing AndAlso Me.MainForm.IsDisposed Then
                        Me.ApplicationContext.MainForm = Nothing
                        Global.System.Windows.Forms.Application.ExitThread()
                    End If
                End Sub
        End Sub

    End Class
End Namespace
