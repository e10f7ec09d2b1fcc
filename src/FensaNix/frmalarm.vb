Namespace FensaNix
''' <summary>
''' Shown by Form1.tmrPoll_Tick when an armed alarm input trips; OK closes it.
''' </summary>
Public Class frmalarm

End Class
End Namespace
