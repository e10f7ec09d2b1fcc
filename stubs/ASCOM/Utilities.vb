' Stand-in for the ASCOM Platform's TraceLogger, Util and AstroUtils: the trace log appends its lines
' to <profile root>/Logs/<name>.log while it is enabled; Util and AstroUtils hold nothing the driver uses.
Namespace ASCOM.Utilities

    Public Class TraceLogger
        Implements IDisposable

        Private ReadOnly logName As String

        Public Property Enabled As Boolean

        Public Sub New(logFileType As String, logFileName As String)
            logName = logFileName
        End Sub

        Public Sub LogMessage(identifier As String, message As String)
            If Enabled Then
                Dim folder As String = Path.Combine(Profile.Root, "Logs")
                Directory.CreateDirectory(folder)
                File.AppendAllText(Path.Combine(folder, logName & ".log"),
                                   DateTime.Now.ToString("HH:mm:ss.fff") & " " & identifier & " " & message & Environment.NewLine)
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class Util
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace

Namespace ASCOM.Astrometry.AstroUtils

    Public Class AstroUtils
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
