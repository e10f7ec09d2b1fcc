Namespace FensaNix
''' <summary>
''' Shown by Form1.Timer1_Tick when an armed alarm input trips; OK closes it.
''' </summary>
Public Class frmalarm

End Class
End Namespace
