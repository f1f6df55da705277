' Stores one log entry tied to a job and a history ID, with a status and notes. Strings default to
' empty and JobID to 0, and the full constructor also sets the inherited ID and ModifiedDate.
Option Explicit On

Public Class ScheduleLogDetails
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

    Private _HistoryID As String = ""
    Public Property HistoryID() As String
        Get
            Return _HistoryID
        End Get
        Set(ByVal Value As String)
            _HistoryID = Value
        End Set
    End Property

    Private _Status As String = ""
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal Value As String)
            _Status = Value
        End Set
    End Property

    Private _Notes As String = ""
    Public Property Notes() As String
        Get
            Return _Notes
        End Get
        Set(ByVal Value As String)
            _Notes = Value
        End Set
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Repeats the field initializers through the setters; the inherited members keep whatever
    ''' DetailsBase gives them.
    ''' </summary>
    Public Sub New()

        JobID = 0
        HistoryID = ""
        Status = ""
        Notes = ""

    End Sub

    ''' <summary>
    ''' HistoryID is a String here, as in ScheduleHistoryDetails; Me is needed because each
    ''' parameter hides its same-named property.
    ''' </summary>
    Public Sub New(ByVal ID As Integer, ByVal jobID As Integer, ByVal historyID As String, ByVal status As String, ByVal notes As String, ByVal modifiedDate As DateTime)

        Me.ID = ID
        Me.JobID = jobID
        Me.HistoryID = historyID
        Me.Status = status
        Me.Notes = notes
        Me.ModifiedDate = modifiedDate

    End Sub

#End Region

End Class
