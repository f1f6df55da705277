''' <summary>
''' Settings for one scheduled report group. String fields start empty and numeric fields start at
''' 0, but the parameterized constructor copies whatever it is given, including Nothing.
''' </summary>
Public Class ScheduleGroupDetails
    Inherits DetailsBase

    Private _GroupDescription As String = ""
    Private _RoleID As Integer = 0
    Private _FrequencyID As Integer = 0
    ''' <summary>
    ''' Date is a value type, so Nothing here is Date.MinValue, not a null. Code testing for "no
    ''' date" must compare against that value.
    ''' </summary>
    Private _StartDate As Date = Nothing
    ''' <summary>
    ''' With both dates left at the default, EndDate equals StartDate, so a fresh object compares as
    ''' a zero-length range rather than as having no dates.
    ''' </summary>
    Private _EndDate As Date = Nothing
    ''' <summary>
    ''' The start time is kept in 12-hour parts. The defaults give 12:00 AM; 2:30 PM would be hour
    ''' 2, minute 30 and "PM". The setters do no range check, so an hour of 13 is stored as given.
    ''' </summary>
    Private _StartTimeHour As Integer = 12
    Private _StartTimeMinute As Integer = 0
    ''' <summary>
    ''' Held as free text rather than a flag, so the setter stores lowercase or any other string
    ''' unchanged, and the parameterized constructor can leave Nothing here.
    ''' </summary>
    Private _StartTimeAmPm As String = "AM"
    Private _MonthlyType As Integer = 0
    ''' <summary>
    ''' Like the hour and minute, MonthlyDay has no range check, so 0 (its default) and 31 are both
    ''' kept exactly as given.
    ''' </summary>
    Private _MonthlyDay As Integer = 0
    Private _VariableInterval As Integer = 0
    Private _VariableTarget As Integer = 0
    ''' <summary>
    ''' Only its setter and the parameterized constructor change this field; nothing in this class
    ''' records a run by itself.
    ''' </summary>
    Private _LastExecutionDate As Date = Nothing
    ''' <summary>
    ''' The mail fields below are not tied to this flag: they can hold text while it is False and
    ''' stay empty while it is True, because no setter here looks at any other field.
    ''' </summary>
    Private _IsEmailReport As Boolean = False
    Private _SendMailTo As String = ""
    Private _MailFrom As String = ""
    Private _MailSubject As String = ""
    Private _MailBody As String = ""
    Private _DaysToRun As String = ""
    Private _IsOutputMerged As Boolean = False
    Private _UseEachUserInRole As Boolean = False
    ''' <summary>
    ''' Stored, not computed: no code here derives it from StartDate, FrequencyID, the start time or
    ''' LastExecutionDate, so whoever changes those must also set this if the values are to agree.
    ''' </summary>
    Private _NextRunDate As Date = Nothing

    Property GroupDescription() As String
        Get
            Return _GroupDescription
        End Get
        Set(ByVal Value As String)
            _GroupDescription = Value
        End Set
    End Property

    Property RoleID() As Integer
        Get
            Return _RoleID
        End Get
        Set(ByVal Value As Integer)
            _RoleID = Value
        End Set
    End Property

    Property FrequencyID() As Integer
        Get
            Return _FrequencyID
        End Get
        Set(ByVal Value As Integer)
            _FrequencyID = Value
        End Set
    End Property

    Property StartDate() As Date
        Get
            Return _StartDate
        End Get
        Set(ByVal Value As Date)
            _StartDate = Value
        End Set
    End Property

    Property EndDate() As Date
        Get
            Return _EndDate
        End Get
        Set(ByVal Value As Date)
            _EndDate = Value
        End Set
    End Property

    Property StartTimeHour() As Integer
        Get
            Return _StartTimeHour
        End Get
        Set(ByVal Value As Integer)
            _StartTimeHour = Value
        End Set
    End Property

    Property StartTimeMinute() As Integer
        Get
            Return _StartTimeMinute
        End Get
        Set(ByVal Value As Integer)
            _StartTimeMinute = Value
        End Set
    End Property

    Property StartTimeAmPm() As String
        Get
            Return _StartTimeAmPm
        End Get
        Set(ByVal Value As String)
            _StartTimeAmPm = Value
        End Set
    End Property

    Property MonthlyType() As Integer
        Get
            Return _MonthlyType
        End Get
        Set(ByVal Value As Integer)
            _MonthlyType = Value
        End Set
    End Property

    Property MonthlyDay() As Integer
        Get
            Return _MonthlyDay
        End Get
        Set(ByVal Value As Integer)
            _MonthlyDay = Value
        End Set
    End Property

    Property VariableInterval() As Integer
        Get
            Return _VariableInterval
        End Get
        Set(ByVal Value As Integer)
            _VariableInterval = Value
        End Set
    End Property

    Property VariableTarget() As Integer
        Get
            Return _VariableTarget
        End Get
        Set(ByVal Value As Integer)
            _VariableTarget = Value
        End Set
    End Property

    Property LastExecutionDate() As Date
        Get
            Return _LastExecutionDate
        End Get
        Set(ByVal Value As Date)
            _LastExecutionDate = Value
        End Set
    End Property

    Property IsEmailReport() As Boolean
        Get
            Return _IsEmailReport
        End Get
        Set(ByVal Value As Boolean)
            _IsEmailReport = Value
        End Set
    End Property

    Property SendMailTo() As String
        Get
            Return _SendMailTo
        End Get
        Set(ByVal Value As String)
            _SendMailTo = Value
        End Set
    End Property

    Property MailFrom() As String
        Get
            Return _MailFrom
        End Get
        Set(ByVal Value As String)
            _MailFrom = Value
        End Set
    End Property

    Property MailSubject() As String
        Get
            Return _MailSubject
        End Get
        Set(ByVal Value As String)
            _MailSubject = Value
        End Set
    End Property

    Property MailBody() As String
        Get
            Return _MailBody
        End Get
        Set(ByVal Value As String)
            _MailBody = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as one string with no parsing or validation in this class, so its format is whatever
    ''' the code that fills it uses.
    ''' </summary>
    Property DaysToRun() As String
        Get
            Return _DaysToRun
        End Get
        Set(ByVal Value As String)
            _DaysToRun = Value
        End Set
    End Property

    Property IsOutputMerged() As Boolean
        Get
            Return _IsOutputMerged
        End Get
        Set(ByVal Value As Boolean)
            _IsOutputMerged = Value
        End Set
    End Property

    Property UseEachUserInRole() As Boolean
        Get
            Return _UseEachUserInRole
        End Get
        Set(ByVal Value As Boolean)
            _UseEachUserInRole = Value
        End Set
    End Property

    Property NextRunDate() As Date
        Get
            Return _NextRunDate
        End Get
        Set(ByVal Value As Date)
            _NextRunDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves every field at its declared default, giving 12:00 AM, zero numbers, empty strings,
    ''' False flags and Date.MinValue for each date; ID keeps whatever value DetailsBase starts it
    ''' with.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Arguments are positional and follow the property order. Adjacent Integer or Date parameters
    ''' can be swapped without a compile error. Nothing checks that EndDate falls after StartDate.
    ''' ID comes from DetailsBase; the Added and Modified audit fields are left unset.
    ''' </summary>
    Sub New(ByVal ID As Integer, ByVal groupDescription As String, ByVal roleID As Integer, ByVal frequencyID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal startTimeHour As Integer, ByVal startTimeMinute As Integer, ByVal startTimeAmPm As String, ByVal monthlyType As Integer, ByVal monthlyDay As Integer, ByVal variableInterval As Integer, ByVal variableTarget As Integer, ByVal lastExecutionDate As Date, ByVal isEmailReport As Boolean, ByVal sendMailTo As String, ByVal mailFrom As String, ByVal mailSubject As String, ByVal mailBody As String, ByVal daysToRun As String, ByVal isOutputMerged As Boolean, ByVal useEachUserInRole As Boolean, ByVal nextRunDate As Date)
        ' VB names are case-insensitive, so each parameter hides the property of the same name,
        ' and only the Me. qualifier makes these lines reach the property; without it, ID = ID
        ' would assign the parameter to itself and leave the object unchanged.
        Me.ID = ID
        ' Each line goes through the property setter rather than the backing field, so any check
        ' later added to a setter also applies to objects built by this constructor.
        Me.GroupDescription = groupDescription
        Me.RoleID = roleID
        Me.FrequencyID = frequencyID
        Me.StartDate = startDate
        Me.EndDate = endDate
        Me.StartTimeHour = startTimeHour
        Me.StartTimeMinute = startTimeMinute
        Me.StartTimeAmPm = startTimeAmPm
        Me.MonthlyType = monthlyType
        Me.MonthlyDay = monthlyDay
        Me.VariableInterval = variableInterval
        Me.VariableTarget = variableTarget
        Me.LastExecutionDate = lastExecutionDate
        Me.IsEmailReport = isEmailReport
        Me.SendMailTo = sendMailTo
        Me.MailFrom = mailFrom
        Me.MailSubject = mailSubject
        Me.MailBody = mailBody
        Me.DaysToRun = daysToRun
        Me.IsOutputMerged = isOutputMerged
        Me.UseEachUserInRole = useEachUserInRole
        Me.NextRunDate = nextRunDate
    End Sub

End Class
