' Holds the values of one history entry: job and folder IDs, output file name and type, status,
' actual and scheduled times, execution time as text, recipients, instance and message text, a
' description and a deleted flag. It only stores values. Nothing here derives ExecutionTime from
' StartTime and EndTime, or checks that EndTime follows StartTime. The full constructor copies
' fifteen arguments onto the properties in order. The empty one leaves every field at its
' initializer.
Option Explicit On

Public Class ScheduleHistoryDetails
    Inherits DetailsBase

#Region " Properties "

    ''' <summary>
    ''' HistoryID has no initializer, so it is Nothing after the parameterless constructor;
    ''' ExecutionTime, EmailedTo, CurrentInstance and JobDescription behave the same, while
    ''' FileName, FileType, Status and JobMessage start as empty strings.
    ''' </summary>
    Private _HistoryID As String
    Public Property HistoryID() As String
        Get
            Return _HistoryID
        End Get
        Set(ByVal Value As String)
            _HistoryID = Value
        End Set
    End Property

    Private _JobID As Integer
    Public Property JobID() As Integer
        Get
            Return _JobID
        End Get
        Set(ByVal Value As Integer)
            _JobID = Value
        End Set
    End Property

    Private _FileName As String = ""
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal Value As String)
            _FileName = Value
        End Set
    End Property

    Private _FileType As String = ""
    Public Property FileType() As String
        Get
            Return _FileType
        End Get
        Set(ByVal Value As String)
            _FileType = Value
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

    ''' <summary>
    ''' A DateTime cannot be Nothing, so an unset StartTime, EndTime or ScheduledStartTime holds
    ''' DateTime.MinValue, and a reader cannot tell "never set" apart from that value.
    ''' </summary>
    Private _StartTime As DateTime
    Public Property StartTime() As DateTime
        Get
            Return _StartTime
        End Get
        Set(ByVal Value As DateTime)
            _StartTime = Value
        End Set
    End Property

    Private _EndTime As DateTime
    Public Property EndTime() As DateTime
        Get
            Return _EndTime
        End Get
        Set(ByVal Value As DateTime)
            _EndTime = Value
        End Set
    End Property

    Private _ScheduledStartTime As DateTime
    Public Property ScheduledStartTime() As DateTime
        Get
            Return _ScheduledStartTime
        End Get
        Set(ByVal Value As DateTime)
            _ScheduledStartTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text rather than a TimeSpan; whoever fills it decides its format, and nothing here
    ''' keeps it in step with StartTime and EndTime.
    ''' </summary>
    Private _ExecutionTime As String
    Public Property ExecutionTime() As String
        Get
            Return _ExecutionTime
        End Get
        Set(ByVal Value As String)
            _ExecutionTime = Value
        End Set
    End Property

    Private _EmailedTo As String
    Public Property EmailedTo() As String
        Get
            Return _EmailedTo
        End Get
        Set(ByVal Value As String)
            _EmailedTo = Value
        End Set
    End Property

    Private _CurrentInstance As String
    Public Property CurrentInstance() As String
        Get
            Return _CurrentInstance
        End Get
        Set(ByVal Value As String)
            _CurrentInstance = Value
        End Set
    End Property

    Private _JobMessage As String = ""
    Public Property JobMessage() As String
        Get
            Return _JobMessage
        End Get
        Set(ByVal Value As String)
            _JobMessage = Value
        End Set
    End Property

    Private _FolderID As Integer
    Public Property FolderID() As Integer
        Get
            Return _FolderID
        End Get
        Set(ByVal Value As Integer)
            _FolderID = Value
        End Set
    End Property

    Private _JobDescription As String
    Public Property JobDescription() As String
        Get
            Return _JobDescription
        End Get
        Set(ByVal value As String)
            _JobDescription = value
        End Set
    End Property

    Private _Deleted As Boolean
    Public Property Deleted() As Boolean
        Get
            Return _Deleted
        End Get
        Set(ByVal value As Boolean)
            _Deleted = value
        End Set
    End Property


#End Region

#Region " Constructors "

    ''' <summary>
    ''' Leaves every field at its initializer: empty strings for four of the strings, Nothing for
    ''' the other five, 0 for JobID and FolderID, False for Deleted and DateTime.MinValue for the
    ''' three times.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Arguments map one to one, in order, onto the properties; because they are positional,
    ''' swapping two of the same type, such as startTime and endTime or fileName and fileType,
    ''' compiles without complaint.
    ''' </summary>
    Public Sub New(ByVal historyID As String, ByVal jobID As Integer, ByVal fileName As String, ByVal fileType As String, _
                ByVal status As String, ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal scheduledStartTime As DateTime, ByVal executionTime As String, _
                ByVal emailedTo As String, ByVal currentInstance As String, ByVal jobMessage As String, ByVal folderID As Integer, ByVal jobDescription As String, ByVal deleted As Boolean)

        ' Me is needed on each line because every parameter shares its property's name apart from
        ' case, and VB would otherwise resolve the bare name to the parameter.
        Me.HistoryID = historyID
        Me.JobID = jobID
        Me.FileName = fileName
        Me.FileType = fileType
        Me.Status = status
        Me.StartTime = startTime
        Me.EndTime = endTime
        Me.ScheduledStartTime = scheduledStartTime
        Me.ExecutionTime = executionTime
        Me.EmailedTo = emailedTo
        Me.CurrentInstance = currentInstance
        Me.JobMessage = jobMessage
        Me.FolderID = folderID
        Me.JobDescription = jobDescription
        Me.Deleted = deleted

    End Sub

#End Region

End Class
