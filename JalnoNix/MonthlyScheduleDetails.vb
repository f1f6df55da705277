''' <summary>
''' Holds the monthly settings of one schedule as four integers: a monthly type, a monthly day, a
''' variable interval and a variable target, all 0 by default. Nothing here checks ranges, so any
''' integer is stored, including 0 or a negative.
''' </summary>
Public Class MonthlyScheduleDetails
    Inherits DetailsBase

    Private _MonthlyType As Integer = 0
    Public Property MonthlyType() As Integer
        Get
            Return _MonthlyType
        End Get
        Set(ByVal Value As Integer)
            _MonthlyType = Value
        End Set
    End Property

    Private _MonthlyDay As Integer = 0
    Public Property MonthlyDay() As Integer
        Get
            Return _MonthlyDay
        End Get
        Set(ByVal Value As Integer)
            _MonthlyDay = Value
        End Set
    End Property
    Private _VariableInterval As Integer = 0
    Public Property VariableInterval() As Integer
        Get
            Return _VariableInterval
        End Get
        Set(ByVal Value As Integer)
            _VariableInterval = Value
        End Set
    End Property
    Private _VariableTarget As Integer = 0
    Public Property VariableTarget() As Integer
        Get
            Return _VariableTarget
        End Get
        Set(ByVal Value As Integer)
            _VariableTarget = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub ' New

    ''' <summary>
    ''' The job ID is stored in the inherited ID, so each record is keyed by its job. There is no
    ''' explicit MyBase.New, but VB calls the base constructor implicitly.
    ''' </summary>
    Public Sub New(ByVal jobID As Integer, ByVal monthlyType As Integer, ByVal monthlyDay As Integer, ByVal variableInterval As Integer, ByVal variableTarget As Integer)
        Me.ID = jobID
        Me.MonthlyType = monthlyType
        Me.MonthlyDay = monthlyDay
        Me.VariableInterval = variableInterval
        Me.VariableTarget = variableTarget
    End Sub

End Class
