''' <summary>
''' Abstract exception type derived from ApplicationException; each of its three constructors only
''' forwards the message and inner exception to the matching base constructor.
''' </summary>
Public MustInherit Class DorvenoBaseException
    Inherits ApplicationException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
