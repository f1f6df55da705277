''' <summary>
''' Holds one dynamic parameter: the report ID and connection ID it belongs to, a parameter name and
''' a LookupSQL text, with its own key in the inherited ID.
''' </summary>
Public Class DynamicParameterDetails

    Inherits DetailsBase

    Private _ReportID As Integer
    Public Property ReportID() As Integer
        Get
            Return _ReportID
        End Get
        Set(ByVal Value As Integer)
            _ReportID = Value
        End Set
    End Property

    Private _ConnectionID As Integer
    Public Property ConnectionID() As Integer
        Get
            Return _ConnectionID
        End Get
        Set(ByVal Value As Integer)
            _ConnectionID = Value
        End Set
    End Property

    Private _ParameterName As String
    Public Property ParameterName() As String
        Get
            Return _ParameterName
        End Get
        Set(ByVal Value As String)
            _ParameterName = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored verbatim with no default, so it is Nothing until set; nothing here checks or runs it.
    ''' </summary>
    Private _LookupSQL As String
    Public Property LookupSQL() As String
        Get
            Return _LookupSQL
        End Get
        Set(ByVal Value As String)
            _LookupSQL = Value
        End Set
    End Property

    Public Sub New()
    End Sub ' New


    ''' <summary>
    ''' parameterID becomes the inherited ID, and the audit fields keep their base defaults. Both
    ''' constructors call the base constructor implicitly.
    ''' </summary>
    Public Sub New(ByVal parameterID As Integer, ByVal reportID As Integer, ByVal connectionID As Integer, ByVal parameterName As String, ByVal lookupSQL As String)
        Me.ID = parameterID
        Me.ReportID = reportID
        Me.ConnectionID = connectionID
        Me.ParameterName = parameterName
        Me.LookupSQL = lookupSQL
    End Sub


End Class
