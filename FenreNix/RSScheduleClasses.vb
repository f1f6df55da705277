' Wraps schedule records (layouts, log entries, job options and job parameters) as bindable
' business objects over the SiteProvider.GeneralData provider. Each class turns the provider's
' Details records into its own type through a private single-record converter and a list converter
' built on it. Its shared Select, Insert, Update and Delete methods hand their arguments straight
' to the provider. Option and parameter reads check BizObject.Cache when
' Settings.Report.EnableCaching is on; otherwise they load from the provider and store the result
' with CacheData. Option and parameter inserts and deletes then call PurgeCacheItems so that later
' reads load again from the provider.
Imports System
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports JalnoNix

''' <summary>
''' ScheduleLayout holds one user's named grid layout. ID, AddedBy, AddedDate, ModifiedBy and
''' ModifiedDate are set through members not declared in this class. DataObject exposes the class
''' and its attributed methods to data-source designers.
''' </summary>
<DataObject()> _
Public Class ScheduleLayout
    Inherits RSBase

#Region "Private Member Variables"
    ''' <summary>
    ''' UserID starts at 0 and the strings start as "", so a parameterless instance returns no
    ''' Nothing from these properties until a caller assigns one.
    ''' </summary>
    Private _UserID As Integer = 0
    Private _LayoutName As String = ""
    ''' <summary>
    ''' GridLayout is stored and returned as an opaque string; nothing in this class parses or
    ''' checks it.
    ''' </summary>
    Private _GridLayout As String = ""
    Private _Description As String = ""
    Private _DefaultLayout As Boolean = False
#End Region

#Region "Properties"

    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Integer)
            _UserID = Value
        End Set
    End Property

    Public Property LayoutName() As String
        Get
            Return _LayoutName
        End Get
        Set(ByVal Value As String)
            _LayoutName = Value
        End Set
    End Property

    Public Property GridLayout() As String
        Get
            Return _GridLayout
        End Get
        Set(ByVal Value As String)
            _GridLayout = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property DefaultLayout() As Boolean
        Get
            Return _DefaultLayout
        End Get
        Set(ByVal Value As Boolean)
            _DefaultLayout = Value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Used by the converter to copy every column. Layout values go straight into the backing
    ''' fields, and the ID and audit values go through the inherited properties.
    ''' </summary>
    Public Sub New(ByVal ID As Integer, ByVal userID As Integer, ByVal layoutName As String, ByVal gridLayout As String, ByVal description As String, ByVal defaultLayout As Boolean, ByVal addedBy As String, ByVal addedDate As DateTime, ByVal modifiedBy As String, ByVal modifiedDate As DateTime)
        Me.ID = ID
        Me._UserID = userID
        Me._LayoutName = layoutName
        Me._GridLayout = gridLayout
        Me._Description = description
        Me._DefaultLayout = defaultLayout
        Me.AddedBy = addedBy
        Me.AddedDate = addedDate
        Me.ModifiedBy = modifiedBy
        Me.ModifiedDate = modifiedDate
    End Sub

#End Region

#Region "Template Generated Methods"

#Region "Shared Load Methods"
    ''' <summary>
    ''' Converts one provider record. A Nothing record gives Nothing, so GetDefaultScheduleLayout
    ''' returns Nothing whenever the provider does.
    ''' </summary>
    Private Shared Function GetScheduleLayoutFromScheduleLayoutDetails(ByVal record As ScheduleLayoutDetails) As ScheduleLayout
        If (IsNothing(record)) Then
            Return Nothing
        End If
        Return New ScheduleLayout(record.ID, record.UserID, record.LayoutName, record.GridLayout, record.Description, record.DefaultLayout, record.AddedBy, record.AddedDate, record.ModifiedBy, record.ModifiedDate)
    End Function

    ''' <summary>
    ''' Builds a new list in the provider's order, one element per record. An empty recordset gives
    ''' an empty list. A Nothing recordset makes For Each raise NullReferenceException, so the
    ''' provider must return a list. Nothing elements become Nothing entries and are not skipped.
    ''' </summary>
    Private Shared Function GetScheduleLayoutListFromScheduleLayoutDetailsList(ByVal recordset As List(Of ScheduleLayoutDetails)) As List(Of ScheduleLayout)
        Dim recordsetList As New List(Of ScheduleLayout)
        For Each record As ScheduleLayoutDetails In recordset
            recordsetList.Add( _
                GetScheduleLayoutFromScheduleLayoutDetails(record))
        Next
        Return recordsetList
    End Function

#End Region

#Region "Shared Select Methods"

    ''' <summary>
    ''' Default Select for the class: converts every layout the provider returns for userID, with no
    ''' caching.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Shared Function GetScheduleLayoutByUserID(ByVal userID As Integer) As List(Of ScheduleLayout)
        Return GetScheduleLayoutListFromScheduleLayoutDetailsList(SiteProvider.GeneralData.GetScheduleLayoutByUserID(userID))
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetDefaultScheduleLayout(ByVal userID As Integer) As ScheduleLayout
        Return GetScheduleLayoutFromScheduleLayoutDetails(SiteProvider.GeneralData.GetDefaultScheduleLayout(userID))
    End Function

    ''' <summary>
    ''' Fetches only the grid layout string for the given layout ID, without building a
    ''' ScheduleLayout.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetGridLayoutbyID(ByVal ID As Integer) As String
        ' The caller gets whatever the provider returns, Nothing included.
        Return SiteProvider.GeneralData.GetScheduleGridLayout(ID)
    End Function

#End Region

#Region "Shared Insert Methods"

    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
    Public Shared Function InsertScheduleLayout(ByVal userID As Integer, ByVal layoutName As String, ByVal gridLayout As String, ByVal description As String, ByVal defaultLayout As Boolean, ByVal addedBy As String, ByVal modifiedBy As String) As Integer
        ' ID is passed as 0 for the new record, and both timestamps come from the local clock at
        ' call time. The provider's Integer result is returned unchanged.
        Dim record As New ScheduleLayoutDetails(0, userID, layoutName, gridLayout, description, defaultLayout, addedBy, DateAndTime.Now, modifiedBy, DateAndTime.Now)
        Return SiteProvider.GeneralData.InsertScheduleLayout(record)
    End Function

#End Region

#Region "Shared Update Methods"

    <DataObjectMethod(DataObjectMethodType.Update, True)> _
    Public Shared Function UpdateScheduleLayout(ByVal ID As Integer, ByVal userID As Integer, ByVal layoutName As String, ByVal gridLayout As String, ByVal description As String, ByVal defaultLayout As Boolean, ByVal addedBy As String, ByVal modifiedBy As String) As Boolean
        ' The record also carries DateAndTime.Now as AddedDate, along with the caller's addedBy.
        ' Whether the stored added date changes depends on which columns the provider writes.
        Dim Record As New ScheduleLayoutDetails(ID, userID, layoutName, gridLayout, description, defaultLayout, addedBy, DateAndTime.Now, modifiedBy, DateAndTime.Now)
        Return SiteProvider.GeneralData.UpdateScheduleLayout(Record)
    End Function
    ''' <summary>
    ''' Passes only the layout ID and the user ID and returns the provider's Boolean. How the
    ''' default flag is set is left entirely to the provider.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Update, False)> _
    Public Shared Function UpdateDefaultScheduleLayout(ByVal ID As Integer, ByVal userID As Integer) As Boolean
        Return SiteProvider.GeneralData.UpdateDefaultScheduleLayout(ID, userID)
    End Function

    ''' <summary>
    ''' Sends only the layout ID and the new grid string, so the name, description and default flag
    ''' are not part of this call.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Update, False)> _
    Public Shared Function UpdateGridLayout(ByVal ID As Integer, ByVal newGridLayout As String) As Boolean
        Return SiteProvider.GeneralData.UpdateGridLayout(ID, newGridLayout)
    End Function

#End Region

#Region "Shared Delete Methods"

    ''' <summary>
    ''' Returns the provider's Boolean without touching any cache, because layouts are never cached
    ''' in this class.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Shared Function DeleteScheduleLayoutByID(ByVal ID As Integer) As Boolean
        Return SiteProvider.GeneralData.DeleteScheduleLayoutByID(ID)
    End Function

#End Region

#End Region

End Class

''' <summary>
''' ScheduleLog ties a job ID and a string history ID to a status and notes. Of the inherited
''' members it sets only ID and ModifiedDate.
''' </summary>
<DataObject()> _
Public Class ScheduleLog
    Inherits RSBase

#Region "Private Member Variables"

    Private _JobID As Integer = 0
    ''' <summary>
    ''' HistoryID is a string, unlike JobID. It is the key for the history lookup, the queued-job
    ''' check and the history delete.
    ''' </summary>
    Private _HistoryID As String = ""
    Private _Status As String = ""
    Private _Notes As String = ""

#End Region

#Region "Properties"

    Public Property JobID() As Integer
        Get
            Return Me._JobID
        End Get
        Set(ByVal Value As Integer)
            Me._JobID = Value
        End Set
    End Property

    Public Property HistoryID() As String
        Get
            Return Me._HistoryID
        End Get
        Set(ByVal Value As String)
            Me._HistoryID = Value
        End Set
    End Property

    Public Property Status() As String
        Get
            Return Me._Status
        End Get
        Set(ByVal Value As String)
            Me._Status = Value
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return Me._Notes
        End Get
        Set(ByVal Value As String)
            Me._Notes = Value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' There are no added-by values here. The log record carries only ModifiedDate, which
    ''' InsertScheduleLog fills with the current time.
    ''' </summary>
    Public Sub New(ByVal ID As Integer, ByVal jobID As Integer, ByVal historyID As String, ByVal status As String, ByVal notes As String, ByVal modifiedDate As DateTime)
        Me.ID = ID
        Me._JobID = jobID
        Me._HistoryID = historyID
        Me._Status = status
        Me._Notes = notes
        Me.ModifiedDate = modifiedDate
    End Sub

#End Region

#Region "Template Generated Methods"

#Region "Shared Load Methods"

    ''' <summary>
    ''' A Nothing record gives Nothing, so the list converter can hold Nothing entries.
    ''' </summary>
    Private Shared Function GetScheduleLogFromScheduleLogDetails(ByVal record As ScheduleLogDetails) As ScheduleLog
        If (IsNothing(record)) Then
            Return Nothing
        End If

        Return New ScheduleLog(record.ID, record.JobID, record.HistoryID, record.Status, record.Notes, record.ModifiedDate)

    End Function

    ''' <summary>
    ''' Keeps the provider's order. An empty list gives an empty list, and a Nothing recordset
    ''' throws in For Each.
    ''' </summary>
    Private Shared Function GetScheduleLogListFromScheduleLogDetailsList(ByVal recordset As List(Of ScheduleLogDetails)) As List(Of ScheduleLog)

        Dim recordsetList As New List(Of ScheduleLog)

        For Each record As ScheduleLogDetails In recordset

            recordsetList.Add( _
                GetScheduleLogFromScheduleLogDetails(record))

        Next
        Return recordsetList
    End Function

#End Region

#Region "Shared Select Methods"

    ''' <summary>
    ''' Loads every log entry the provider returns, with no filter and no caching.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Shared Function GetScheduleLog() As List(Of ScheduleLog)

        Return GetScheduleLogListFromScheduleLogDetailsList(SiteProvider.GeneralData.GetScheduleLog())

    End Function

    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetScheduleLogByJobID(ByVal jobID As Integer) As List(Of ScheduleLog)

        Return GetScheduleLogListFromScheduleLogDetailsList(SiteProvider.GeneralData.GetScheduleLogByJobID(jobID))

    End Function

    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetScheduleLogByHistoryID(ByVal historyID As String) As List(Of ScheduleLog)

        Return GetScheduleLogListFromScheduleLogDetailsList(SiteProvider.GeneralData.GetScheduleLogByHistoryID(historyID))

    End Function

    ''' <summary>
    ''' Returns True when the provider's queued on-demand query for historyID yields at least one
    ''' record. For example, two rows give Count 2 and True, and zero rows give False. A Nothing
    ''' result from the provider throws inside the list converter before Count is read.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function CheckForQueuedOnDemandJob(ByVal historyID As String) As Boolean

        Dim records As List(Of ScheduleLogDetails) = Nothing

        Dim queued As Boolean = False

        records = SiteProvider.GeneralData.GetQueuedOnDemandJobByHistoryID(historyID)

        Dim queuedLogs As List(Of ScheduleLog) = Nothing

        queuedLogs = GetScheduleLogListFromScheduleLogDetailsList(records)

        If queuedLogs.Count > 0 Then

            queued = True
        End If

        Return queued

    End Function


#End Region

#Region "Shared Insert Methods"

    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
    Public Shared Function InsertScheduleLog(ByVal jobID As Integer, ByVal historyID As String, ByVal status As String, ByVal notes As String) As Integer

        ' ID 0 marks a new entry and the timestamp is the current time. The provider's Integer
        ' result is returned unchanged.
        Dim record As New ScheduleLogDetails(0, jobID, historyID, status, notes, DateAndTime.Now)

        Return SiteProvider.GeneralData.InsertScheduleLog(record)

    End Function

#End Region


#Region "Shared Delete Methods"

    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Shared Function DeleteScheduleLogByJobID(ByVal jobID As Integer) As Boolean

        Return SiteProvider.GeneralData.DeleteScheduleLogByJobID(jobID)

    End Function
    <DataObjectMethod(DataObjectMethodType.Delete, False)> _
    Public Shared Function DeleteScheduleLogByHistoryID(ByVal historyID As String) As Boolean

        Return SiteProvider.GeneralData.DeleteScheduleLogByHistoryID(historyID)

    End Function
    ''' <summary>
    ''' Passes logDate unchanged; which entries count as matching that date is decided by the
    ''' provider.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete, False)> _
    Public Shared Function DeleteScheduleLogByDate(ByVal logDate As DateTime) As Boolean

        Return SiteProvider.GeneralData.DeleteScheduleLogByDate(logDate)

    End Function
#End Region

#End Region

End Class

''' <summary>
''' ScheduleOption holds a description/value pair belonging to a job. Its reads go through the
''' cache, and its inserts and deletes purge the job's cached entries.
''' </summary>
<DataObject()> _
Public Class ScheduleOption
    Inherits RSBase

#Region "Private Member Variables"

    ''' <summary>
    ''' JobID has no initializer and starts at 0, while the two strings start as "".
    ''' </summary>
    Private _JobID As Integer
    Private _OptionDescription As String = ""
    Private _OptionValue As String = ""

#End Region

#Region "Properties"

    Public Property JobID() As Integer
        Get
            Return Me._JobID
        End Get
        Set(ByVal Value As Integer)
            Me._JobID = Value
        End Set
    End Property

    Public Property OptionDescription() As String
        Get
            Return Me._OptionDescription
        End Get
        Set(ByVal Value As String)
            Me._OptionDescription = Value
        End Set
    End Property

    Public Property OptionValue() As String
        Get
            Return Me._OptionValue
        End Get
        Set(ByVal Value As String)
            Me._OptionValue = Value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The first argument is named scheduleOptionID but is stored in the inherited ID, the same
    ''' member the other classes use.
    ''' </summary>
    Public Sub New(ByVal scheduleOptionID As Integer, ByVal jobID As Integer, ByVal optionDescription As String, ByVal optionValue As String)

        Me.ID = scheduleOptionID

        Me._JobID = jobID
        Me._OptionDescription = optionDescription
        Me._OptionValue = optionValue

    End Sub

#End Region

#Region "Template Generated Methods"

#Region "Shared Load Methods"

    ''' <summary>
    ''' A Nothing record gives Nothing, which GetOptionByID then returns and passes to CacheData.
    ''' </summary>
    Private Shared Function GetScheduleOptionFromScheduleOptionDetails(ByVal record As ScheduleOptionDetails) As ScheduleOption
        If (IsNothing(record)) Then
            Return Nothing
        End If

        Return New ScheduleOption(record.ID, record.JobID, record.OptionDescription, record.OptionValue)

    End Function

    ''' <summary>
    ''' Keeps the provider's order. An empty list gives an empty list, and a Nothing recordset
    ''' throws in For Each.
    ''' </summary>
    Private Shared Function GetScheduleOptionListFromScheduleOptionDetailsList(ByVal recordset As List(Of ScheduleOptionDetails)) As List(Of ScheduleOption)

        Dim recordsetList As New List(Of ScheduleOption)

        For Each record As ScheduleOptionDetails In recordset

            recordsetList.Add( _
                GetScheduleOptionFromScheduleOptionDetails(record))

        Next
        Return recordsetList
    End Function

#End Region

#Region "Shared Select Methods"

    ''' <summary>
    ''' The key is "scheduleOption_ID" plus the number, so ID 7 gives "scheduleOption_ID7"; both
    ''' delete methods purge with the "scheduleOption_ID" text. On a miss, or with caching off, the
    ''' provider is queried and CacheData is still called with the result, even when that result is
    ''' Nothing.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Shared Function GetOptionByID(ByVal scheduleOptionID As Integer) As ScheduleOption

        Dim newCacheKey As String = "scheduleOption_ID" & scheduleOptionID.ToString

        Dim jobOption As ScheduleOption = Nothing

        ' AndAlso short-circuits, so the cache is never read when caching is off. A cached Nothing
        ' counts as a miss and leads to a fresh provider query.
        If Settings.Report.EnableCaching AndAlso Not (IsNothing(BizObject.Cache(newCacheKey))) Then

            jobOption = DirectCast(BizObject.Cache(newCacheKey), ScheduleOption)

        Else

            jobOption = _
                GetScheduleOptionFromScheduleOptionDetails(SiteProvider.GeneralData.GetScheduleOptionByID(scheduleOptionID))

            CacheData(newCacheKey, jobOption)

        End If

        Return jobOption

    End Function

    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Shared Function GetOptionByJobID(ByVal jobID As Integer) As List(Of ScheduleOption)

        ' Job 42 gives "scheduleOption_JobID42", the same text that insert and delete pass to
        ' PurgeCacheItems for that job.
        Dim newCacheKey As String = "scheduleOption_JobID" & jobID.ToString

        Dim jobOptions As List(Of ScheduleOption) = Nothing

        If Settings.Report.EnableCaching AndAlso Not (IsNothing(BizObject.Cache(newCacheKey))) Then

            jobOptions = DirectCast(BizObject.Cache(newCacheKey), List(Of ScheduleOption))

        Else

            jobOptions = _
                GetScheduleOptionListFromScheduleOptionDetailsList(SiteProvider.GeneralData.GetScheduleOptionsByJobID(jobID))

            CacheData(newCacheKey, jobOptions)

        End If

        Return jobOptions

    End Function

    ''' <summary>
    ''' Builds a description-to-value map for the job. Its key adds "Dictionary" to the list key,
    ''' giving "scheduleOption_JobID42Dictionary" for job 42, so it starts with the same purge text.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Shared Function GetOptionsDictionaryByJobID(ByVal jobID As Integer) As ListDictionary

        Dim returnDictionary As New ListDictionary

        Dim newCacheKey As String = "scheduleOption_JobID" & jobID.ToString & "Dictionary"

        If Settings.Report.EnableCaching AndAlso Not (IsNothing(BizObject.Cache(newCacheKey))) Then

            returnDictionary = DirectCast(BizObject.Cache(newCacheKey), ListDictionary)

        Else

            ' Loads from the provider directly rather than through GetOptionByJobID, so the cached
            ' list is neither read nor filled here.
            Dim jobOptions As List(Of ScheduleOption) = _
                GetScheduleOptionListFromScheduleOptionDetailsList(SiteProvider.GeneralData.GetScheduleOptionsByJobID(jobID))

            For Each jobOption As ScheduleOption In jobOptions

                ' ListDictionary.Add throws ArgumentException on a repeated key and
                ' ArgumentNullException on a Nothing key. Each option description of a job must
                ' therefore be present and unique. Entries keep the provider's order.
                returnDictionary.Add(jobOption.OptionDescription, jobOption.OptionValue)

            Next

            CacheData(newCacheKey, returnDictionary)

        End If

        Return returnDictionary

    End Function

    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Shared Function GetOptionValueByJobIDAndDescription(ByVal jobID As Integer, ByVal optionDescription As String) As String

        ' The description is appended with no separator, so job 42 and "Format" give
        ' "scheduleOption_JobID42Format". DeleteScheduleOptionByJobIDAndDescription purges
        ' it with the job's other option keys.
        Dim newCacheKey As String = "scheduleOption_JobID" & jobID.ToString & optionDescription

        Dim OptionValue As String = ""

        If Settings.Report.EnableCaching AndAlso Not (IsNothing(BizObject.Cache(newCacheKey))) Then

            ' A cached entry is turned back into text with ToString, not cast.
            OptionValue = BizObject.Cache(newCacheKey).ToString()

        Else

            ' The provider already returns a string, so no Details conversion is needed; the
            ' result is cached as is, Nothing included.
            OptionValue = _
                SiteProvider.GeneralData.GetScheduleOptionValueByJobIDAndDescription(jobID, optionDescription)

            CacheData(newCacheKey, OptionValue)

        End If

        Return OptionValue

    End Function

#End Region

#Region "Shared Insert Methods"

    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
    Public Shared Function InsertScheduleOption(ByVal jobID As Integer, ByVal optionDescription As String, ByVal optionValue As String) As Integer

        ' This Details constructor takes no ID argument, unlike the insert records built by the
        ' other classes.
        Dim record As New ScheduleOptionDetails(jobID, optionDescription, optionValue)

        Dim newID As Integer = _
            SiteProvider.GeneralData.InsertScheduleOption(record)
        ' Runs after the provider call and drops only the job-keyed entries. Entries keyed by
        ' option ID are left in place.
        PurgeCacheItems("scheduleOption_JobID" & jobID.ToString)

        Return newID

    End Function

#End Region

#Region "Shared Delete Methods"

    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Shared Function DeleteScheduleOptionByJobIDAndDescription(ByVal jobID As Integer, ByVal optionDescription As String) As Boolean
        ' The provider's result is captured first and returned after both purges, so the cache is
        ' purged even when the provider returns False.
        Dim result As Boolean = _
            SiteProvider.GeneralData.DeleteScheduleOptionByJobIDAndDescription(jobID, optionDescription)
        ' Purges by the shared option key prefix text for this job, and the ID-keyed entries.
        PurgeCacheItems("scheduleOption_JobID" & jobID.ToString)
        PurgeCacheItems("scheduleOption_ID")
        Return result
    End Function

    <DataObjectMethod(DataObjectMethodType.Delete, False)> _
    Public Shared Function DeleteScheduleOptionByJobID(ByVal jobID As Integer) As Boolean
        ' The provider's result is kept aside, so both purges run whatever Boolean the provider
        ' returns.
        Dim result As Boolean = _
            SiteProvider.GeneralData.DeleteScheduleOptionByJobID(jobID)
        ' Purges by the shared option key prefix text for this job, and the ID-keyed entries.
        PurgeCacheItems("scheduleOption_JobID" & jobID.ToString)
        PurgeCacheItems("scheduleOption_ID")
        Return result
    End Function

#End Region

#End Region

End Class

''' <summary>
''' ScheduleParameter stores a named value for a job, along with two flags that are passed through
''' unchanged.
''' </summary>
<DataObject()> _
Public Class ScheduleParameter
    Inherits RSBase

#Region "Private Member Variables"

    Private _JobID As Integer
    ''' <summary>
    ''' No initializers: the strings start as Nothing, unlike the "" defaults in the other classes,
    ''' and both flags start False.
    ''' </summary>
    Private _ParameterName As String
    Private _ParameterValue As String
    Private _IncludeValue As Boolean
    Private _DateToken As Boolean

#End Region

#Region "Properties"

    Public Property JobID() As Integer
        Get
            Return Me._JobID
        End Get
        Set(ByVal Value As Integer)
            Me._JobID = Value
        End Set
    End Property

    Public Property ParameterName() As String
        Get
            Return Me._ParameterName
        End Get
        Set(ByVal Value As String)
            Me._ParameterName = Value
        End Set
    End Property

    Public Property ParameterValue() As String
        Get
            Return Me._ParameterValue
        End Get
        Set(ByVal Value As String)
            Me._ParameterValue = Value
        End Set
    End Property

    Public Property IncludeValue() As Boolean
        Get
            Return Me._IncludeValue
        End Get
        Set(ByVal Value As Boolean)
            Me._IncludeValue = Value
        End Set
    End Property

    Public Property DateToken() As Boolean
        Get
            Return Me._DateToken
        End Get
        Set(ByVal Value As Boolean)
            Me._DateToken = Value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal ID As Integer, ByVal jobID As Integer, ByVal parameterName As String, ByVal parameterValue As String, ByVal includeValue As Boolean, ByVal dateToken As Boolean)
        Me.ID = ID
        Me._JobID = jobID
        Me._ParameterName = parameterName
        Me._ParameterValue = parameterValue
        Me._IncludeValue = includeValue
        Me._DateToken = dateToken
    End Sub

#End Region

#Region "Template Generated Methods"

#Region "Shared Load Methods"

    Private Shared Function GetScheduleParameterFromScheduleParameterDetails(ByVal record As ScheduleParameterDetails) As ScheduleParameter
        If (IsNothing(record)) Then
            Return Nothing
        End If

        Return New ScheduleParameter(record.ID, record.JobID, record.ParameterName, record.ParameterValue, record.IncludeValue, record.DateToken)

    End Function

    Private Shared Function GetScheduleParameterListFromScheduleParameterDetailsList(ByVal recordset As List(Of ScheduleParameterDetails)) As List(Of ScheduleParameter)

        Dim recordsetList As New List(Of ScheduleParameter)

        For Each record As ScheduleParameterDetails In recordset

            recordsetList.Add( _
                GetScheduleParameterFromScheduleParameterDetails(record))

        Next
        Return recordsetList
    End Function

#End Region

#Region "Shared Select Methods"

    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Shared Function GetScheduleParameterByJobID(ByVal jobID As Integer) As List(Of ScheduleParameter)

        ' The key uses the "scheduleParameterJobID_" prefix, so job 42 gives
        ' "scheduleParameterJobID_42", the same text that insert and delete purge. The hit, miss
        ' and CacheData steps follow the option reads.
        Dim newCacheKey As String = "scheduleParameterJobID_" & jobID.ToString

        Dim parameters As List(Of ScheduleParameter) = Nothing

        If Settings.Report.EnableCaching AndAlso Not (IsNothing(BizObject.Cache(newCacheKey))) Then

            parameters = DirectCast(BizObject.Cache(newCacheKey), List(Of ScheduleParameter))

        Else

            parameters = _
                GetScheduleParameterListFromScheduleParameterDetailsList(SiteProvider.GeneralData.GetScheduleParameterByJobID(jobID))

            CacheData(newCacheKey, parameters)

        End If

        Return parameters

    End Function

#End Region

#Region "Shared Insert Methods"

    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
    Public Shared Function InsertScheduleParameter(ByVal jobID As Integer, ByVal parameterName As String, ByVal parameterValue As String, ByVal includeValue As Boolean, ByVal dateToken As Boolean) As Integer

        ' ID 0 marks a new parameter. The provider's Integer result is returned after the purge.
        Dim record As New ScheduleParameterDetails(0, jobID, parameterName, parameterValue, includeValue, dateToken)

        Dim newID As Integer = _
            SiteProvider.GeneralData.InsertScheduleParameter(record)

        ' The purge follows the provider call, so the next GetScheduleParameterByJobID for this
        ' job loads from the provider again.
        PurgeCacheItems("scheduleParameterJobID_" & jobID.ToString)
        Return newID

    End Function

#End Region

#Region "Shared Delete Methods"

    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Shared Function DeleteScheduleParameterByJobID(ByVal jobID As Integer) As Boolean

        ' The result is captured first, so the purge runs whatever Boolean the provider returns.
        Dim result As Boolean = _
            SiteProvider.GeneralData.DeleteScheduleParameterByJobID(jobID)

        PurgeCacheItems("scheduleParameterJobID_" & jobID.ToString)
        Return result

    End Function

#End Region

#End Region

End Class
