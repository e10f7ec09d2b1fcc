' Stand-in for the ASCOM Platform's exceptions (namespace ASCOM) that the FensaNix driver throws.
Namespace ASCOM

    ''' <summary>
    ''' These derive from Exception itself, not the Platform's DriverException, and carry no error
    ''' number.
    ''' </summary>
    Public Class ActionNotImplementedException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class NotConnectedException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class MethodNotImplementedException
        Inherits Exception

        Public Sub New(method As String)
            MyBase.New(method & " is not implemented by this driver")
        End Sub
    End Class

    Public Class PropertyNotImplementedException
        Inherits Exception

        Public Sub New([property] As String, accessorSet As Boolean)
            MyBase.New([property] & If(accessorSet, " Set", " Get") & " is not implemented by this driver")
        End Sub
    End Class

End Namespace
