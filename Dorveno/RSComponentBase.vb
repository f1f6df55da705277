''' <summary>
''' Base class that gives components the trace-log switch and the current user name, both fetched
''' from RSCommon on every access. It also holds ModifiedBy and ModifiedDate audit fields, which
''' default to an empty string and Date's default value.
''' </summary>
Public MustInherit Class RSComponentBase
    Private _modifiedBy As String = ""
    Private _modifiedDate As Date = Nothing

    Public Shared ReadOnly Property TraceLog() As Boolean
        Get
            Return RSCommon.IsTraceLogOn()
        End Get
    End Property

    Public Shared ReadOnly Property CurrentUser() As String
        Get
            Return RSCommon.GetCurrentUser()
        End Get
    End Property

    Public Property ModifiedBy() As String
        Get
            Return _modifiedBy
        End Get
        Set(ByVal value As String)
            _modifiedBy = value
        End Set
    End Property

    Public Property ModifiedDate() As Date
        Get
            Return _modifiedDate
        End Get
        Set(ByVal value As Date)
            _modifiedDate = value
        End Set
    End Property

End Class
