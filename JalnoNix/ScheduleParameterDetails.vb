''' <summary>
''' Holds one parameter of a job: its name, its value as text, and two flags, IncludeValue and
''' DateToken, plus the ID inherited from DetailsBase. It only stores these values and performs no
''' substitution or date handling.
''' </summary>
Public Class ScheduleParameterDetails
    Inherits DetailsBase

#Region " Properties "

    Private _JobID As Integer = 0
    Public Property JobID() As Integer
        Get
            Return _JobID
        End Get
        Set(ByVal Value As Integer)
            _JobID = Value
        End Set
    End Property

    ''' <summary>
    ''' ParameterName and ParameterValue have no initializer, so they are Nothing after the
    ''' parameterless constructor, while JobID starts at 0 and both flags at False.
    ''' </summary>
    Private _ParameterName As String
    Public Property ParameterName() As String
        Get
            Return _ParameterName
        End Get
        Set(ByVal Value As String)
            _ParameterName = Value
        End Set
    End Property

    Private _ParameterValue As String
    Public Property ParameterValue() As String
        Get
            Return _ParameterValue
        End Get
        Set(ByVal Value As String)
            _ParameterValue = Value
        End Set
    End Property

    Private _IncludeValue As Boolean
    Public Property IncludeValue() As Boolean
        Get
            Return _IncludeValue
        End Get
        Set(ByVal Value As Boolean)
            _IncludeValue = Value
        End Set
    End Property

    Private _DateToken As Boolean = False
    Public Property DateToken() As Boolean
        Get
            Return _DateToken
        End Get
        Set(ByVal value As Boolean)
            _DateToken = value
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Arguments are assigned by position, and includeValue and dateToken are both Boolean, so
    ''' passing them in the wrong order compiles unnoticed.
    ''' </summary>
    Public Sub New(ByVal ID As Integer, ByVal jobID As Integer, ByVal parameterName As String, ByVal parameterValue As String, ByVal includeValue As Boolean, ByVal dateToken As Boolean)

        Me.ID = ID
        Me.JobID = jobID
        Me.ParameterName = parameterName
        Me.ParameterValue = parameterValue
        Me.IncludeValue = includeValue
        Me.DateToken = dateToken

    End Sub

#End Region

End Class
