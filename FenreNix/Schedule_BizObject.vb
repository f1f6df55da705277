' Business objects for scheduled report jobs. ScheduleGroupJob links group IDs to job IDs, and
' ScheduleHistory records each queued or finished run of a job. Each public shared method calls
' SiteProvider.GeneralData and turns the returned details records into business objects through
' the private converters. Single-record and group lookups may read from BizObject.Cache when
' Settings.Report.EnableCaching is on. Every insert, update and delete passes matching key strings
' to BizObject.PurgeCacheItems so later lookups reload from the provider. History deletes also
' remove output files under the configured base path and related ScheduleLog rows before removing
' the history rows.
Imports System
Imports System.Web
Imports Dorveno.Common
Imports System.ComponentModel
Imports System.Data
Imports System.Text
Imports System.Collections.Generic
Imports JalnoNix

''' <summary>
''' ScheduleGroupJob class.
''' </summary>
<DataObject()>
Public Class ScheduleGroupJob
	Inherits RSBase

	#Region "Private Member Variables"

	''' <summary>
	''' Both IDs start at 0, so an object built with the default constructor carries zero IDs until
	''' they are set.
	''' </summary>
	Private _GroupID As Integer = 0
	Private _JobID As Integer = 0

	#End Region


	#Region "Public Properties"

	''' <summary>
	''' The GroupID of the ScheduleGroupJob.
	''' </summary>
	Public Property GroupID() As Integer
		Get
			Return _GroupID
		End Get
		Set(ByVal Value As Integer)
			_GroupID = Value
		End Set
	End Property

	''' <summary>
	''' The JobID of the ScheduleGroupJob.
	''' </summary>
	Public Property JobID() As Integer
		Get
			Return _JobID
		End Get
		Set(ByVal Value As Integer)
			_JobID = Value
		End Set
	End Property

#End Region

#Region "Constructors"

	''' <summary>
	''' The Default Constructor.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' The Full Constructor.
	''' </summary>
	Public Sub New(ByVal groupID As Integer, ByVal jobID As Integer)
		' The base constructor runs before the two IDs are assigned through the properties.
		MyBase.New()
		Me.GroupID = groupID
		Me.JobID = jobID
	End Sub

#End Region


#Region "Methods"

	''' <summary>
	''' Creates a ScheduleGroupJob BizObject from a ScheduleGroupJobDetails object.
	''' </summary>
	Private Shared Function GetScheduleGroupJobFromScheduleGroupJobDetails(ByVal record As ScheduleGroupJobDetails) As ScheduleGroupJob

		' A missing provider record gives Nothing rather than an object with zero IDs, so callers
		' must check for Nothing.
		If IsNothing(record) Then
			Return Nothing
		Else
			Return New ScheduleGroupJob(record.GroupID, record.JobID)
		End If

	End Function

	''' <summary>
	''' Creates a List(Of ScheduleGroupJob) from a List(Of ScheduleGroupJobDetails).
	''' </summary>
	Private Shared Function GetScheduleGroupJobListFromScheduleGroupJobDetailsList(ByVal recordset As List(Of ScheduleGroupJobDetails)) As List(Of ScheduleGroupJob)
		' The result has one entry per input record, in provider order. A Nothing record becomes a
		' Nothing entry, and a Nothing recordset makes the For Each throw.
		Dim BizObjects As List(Of ScheduleGroupJob) = New List(Of ScheduleGroupJob)

		For Each record As ScheduleGroupJobDetails In recordset
			BizObjects.Add(GetScheduleGroupJobFromScheduleGroupJobDetails(record))
		Next
		Return BizObjects
	End Function

	''' <summary>
	''' Returns a ScheduleGroupJob object filled with the data taken from the database.
	''' </summary>
	<DataObjectMethodAttribute(DataObjectMethodType.Select, True)> _
	Public Shared Function GetScheduleGroupJobByID(ByVal groupID As Integer, ByVal jobID As Integer) As ScheduleGroupJob

		' Cache.
		Dim key As String = "scheduleGroupJob_GroupID" & CStr(groupID) & "_JobID" & CStr(jobID)
		' The cache is read only when caching is enabled. The write further down always goes
		' through CacheData. For group 12 and job 3 the key is
		' "scheduleGroupJob_GroupID12_JobID3", which begins with the list key
		' "scheduleGroupJob_GroupID12" for the same group.
		If Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(key)) Then
			Return CType(BizObject.Cache(key), ScheduleGroupJob)
		End If
		' END Cache.

		Dim record As ScheduleGroupJobDetails = SiteProvider.GeneralData.GetScheduleGroupJobByID(groupID, jobID)
		' This can be Nothing when the provider finds no pair, and that Nothing is what gets
		' handed to CacheData.
		Dim groupJob As ScheduleGroupJob = GetScheduleGroupJobFromScheduleGroupJobDetails(record)

		' Cache.
		CacheData(key, groupJob)
		' END Cache.

		Return groupJob
	End Function

	''' <summary>
	''' Returns a collection of ScheduleGroupJob objects.
	''' </summary>
	<DataObjectMethodAttribute(DataObjectMethodType.Select, False)> _
	Public Shared Function GetScheduleGroupJobsByGroupID(ByVal groupID As Integer) As List(Of ScheduleGroupJob)

		' Cache.
		Dim key As String = "scheduleGroupJob_GroupID" & CStr(groupID)
		' The list for group 12 is cached under "scheduleGroupJob_GroupID12". Inserts and group
		' deletes for group 12 purge that same string.
		If Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(key)) Then
			Return CType(BizObject.Cache(key), List(Of ScheduleGroupJob))
		End If
		' END Cache.

		Dim recordset As List(Of ScheduleGroupJobDetails) = SiteProvider.GeneralData.GetScheduleGroupJobsByGroupID(groupID)
		' The list built here is the object that is cached and returned, so callers that change it
		' also change the cached copy until the key is purged.
		Dim bizObjects As List(Of ScheduleGroupJob) = GetScheduleGroupJobListFromScheduleGroupJobDetailsList(recordset)

		' Cache.
		CacheData(key, bizObjects)
		' END Cache.

		Return bizObjects
	End Function

	''' <summary>
	''' Inserts a ScheduleGroupJob object.
	''' </summary>
	<DataObjectMethodAttribute(DataObjectMethodType.Insert, True)> _
	Public Shared Function InsertScheduleGroupJob(ByVal groupID As Integer, ByVal jobID As Integer) As Integer
		' The details object is built from the two IDs alone. The integer result is passed back
		' from the provider unchanged.
		Dim newDetails As ScheduleGroupJobDetails = New ScheduleGroupJobDetails(groupID, jobID)
		' The purge runs after the insert, so a group list read after this call reloads and
		' includes the new pair.
		Dim result As Integer = SiteProvider.GeneralData.InsertScheduleGroupJob(newDetails)

		' Cache.
		BizObject.PurgeCacheItems("scheduleGroupJob_GroupID" & CStr(groupID))
		' END Cache.

		Return result
	End Function

	''' <summary>
	''' Deletes a ScheduleGroupJob object.
	''' </summary>
	<DataObjectMethodAttribute(DataObjectMethodType.Delete, True)> _
	Public Shared Function DeleteScheduleGroupJobByGroupID(ByVal groupID As Integer) As Boolean
		' The purge uses the group's list key whatever the provider returns, so a failed delete
		' still clears the cached list.
		Dim result As Boolean = SiteProvider.GeneralData.DeleteScheduleGroupJobByGroupID(groupID)

		' Cache.
		BizObject.PurgeCacheItems("scheduleGroupJob_GroupID" & CStr(groupID))
		' END Cache.

		Return result
	End Function

	''' <summary>.
	''' Deletes a ScheduleGroupJob object.
	''' </summary>
	<DataObjectMethodAttribute(DataObjectMethodType.Delete, False)> _
	Public Shared Function DeleteScheduleGroupJobByJobID(ByVal jobID As Integer) As Boolean
		' Only the job ID is known here, so no group-specific key can be built and the bare
		' "scheduleGroupJob" string is passed to the purge.
		Dim result As Boolean = SiteProvider.GeneralData.DeleteScheduleGroupJobByJobID(jobID)

		' Cache.
		BizObject.PurgeCacheItems("scheduleGroupJob")
		' END Cache.

		Return result
	End Function

#End Region

End Class


''' <summary>
''' ScheduleHistory class.
''' </summary>
<DataObject()>
Public Class ScheduleHistory
	Inherits RSBase

#Region "Private Member Variables"

	''' <summary>
	''' The history ID is a string key, while job and folder IDs are integers. Lookups, deletes and
	''' cache keys all use the string form directly.
	''' </summary>
	Private _HistoryID As String
	Private _JobID As Integer
	Private _FileName As String
	Private _FileType As String
	''' <summary>
	''' Code in this class compares this value with the exact strings "Failed" and "Success".
	''' </summary>
	Private _Status As String
	Private _StartTime As DateTime
	Private _EndTime As DateTime
	Private _ScheduledStartTime As DateTime

	''' <summary>
	''' The execution time is kept as a string supplied by the caller and is not computed from the
	''' start and end times.
	''' </summary>
	Private _ExecutionTime As String
	Private _EmailedTo As String
	''' <summary>
	''' Delete logic treats the value "Y" as marking the job's current instance.
	''' </summary>
	Private _CurrentInstance As String
	Private _JobMessage As String
	Private _FolderID As Integer
	Private _JobDescription As String
	Private _Deleted As Boolean

#End Region


#Region "Public Properties"

	''' <summary>
	''' The HistoryID of the ScheduleHistory.
	''' </summary>
	Public Property HistoryID() As String
		Get
			Return _HistoryID
		End Get
		Set(ByVal Value As String)
			_HistoryID = Value
		End Set
	End Property

	''' <summary>
	''' The JobID of the ScheduleHistory.
	''' </summary>
	Public Property JobID() As Integer
		Get
			Return _JobID
		End Get
		Set(ByVal Value As Integer)
			_JobID = Value
		End Set
	End Property

	''' <summary>
	''' The FileName of the ScheduleHistory.
	''' </summary>
	Public Property FileName() As String
		Get
			Return _FileName
		End Get
		Set(ByVal Value As String)
			_FileName = Value
		End Set
	End Property

	''' <summary>
	''' The FileType of the ScheduleHistory.
	''' </summary>
	Public Property FileType() As String
		Get
			Return _FileType
		End Get
		Set(ByVal Value As String)
			_FileType = Value
		End Set
	End Property

	''' <summary>
	''' The Status of the ScheduleHistory.
	''' </summary>
	Public Property Status() As String
		Get
			Return _Status
		End Get
		Set(ByVal Value As String)
			_Status = Value
		End Set
	End Property

	''' <summary>
	''' The StartTime of the ScheduleHistory.
	''' </summary>
	Public Property StartTime() As DateTime
		Get
			Return _StartTime
		End Get
		Set(ByVal Value As DateTime)
			_StartTime = Value
		End Set
	End Property

	''' <summary>
	''' The EndTime of the ScheduleHistory.
	''' </summary>
	Public Property EndTime() As DateTime
		Get
			Return _EndTime
		End Get
		Set(ByVal Value As DateTime)
			_EndTime = Value
		End Set
	End Property

	''' <summary>
	''' The ScheduledStartTime of the ScheduleHistory.
	''' </summary>
	Public Property ScheduledStartTime() As DateTime
		Get
			Return _ScheduledStartTime
		End Get
		Set(ByVal Value As DateTime)
			_ScheduledStartTime = Value
		End Set
	End Property


	''' <summary>
	''' The ExecutionTime of the ScheduleHistory.
	''' </summary>
	Public Property ExecutionTime() As String
		Get
			Return _ExecutionTime
		End Get
		Set(ByVal Value As String)
			_ExecutionTime = Value
		End Set
	End Property

	''' <summary>
	''' The EmailedTo of the ScheduleHistory.
	''' </summary>
	Public Property EmailedTo() As String
		Get
			Return _EmailedTo
		End Get
		Set(ByVal Value As String)
			_EmailedTo = Value
		End Set
	End Property

	''' <summary>
	''' The CurrentInstance of the ScheduleHistory.
	''' </summary>
	Public Property CurrentInstance() As String
		Get
			Return _CurrentInstance
		End Get
		Set(ByVal Value As String)
			_CurrentInstance = Value
		End Set
	End Property

	''' <summary>
	''' The JobMessage of the ScheduleHistory.
	''' </summary>
	Public Property JobMessage() As String
		Get
			Return _JobMessage
		End Get
		Set(ByVal Value As String)
			_JobMessage = Value
		End Set
	End Property

	''' <summary>
	''' The FolderID of the ScheduleHistory.
	''' </summary>
	Public Property FolderID() As Integer
		Get
			Return _FolderID
		End Get
		Set(ByVal Value As Integer)
			_FolderID = Value
		End Set
	End Property

	''' <summary>
	''' The JobDescription of the ScheduleHistory.
	''' </summary>
	Public Property JobDescription() As String
		Get
			Return _JobDescription
		End Get
		Set(ByVal Value As String)
			_JobDescription = Value
		End Set
	End Property


	''' <summary>
	''' The Deleted of the ScheduleHistory.
	''' </summary>
	Public Property Deleted() As Boolean
		Get
			Return _Deleted
		End Get
		Set(ByVal Value As Boolean)
			_Deleted = Value
		End Set
	End Property

	''' <summary>
	''' Builds HTML for a history row. A "Failed" status takes precedence, then a non-empty file
	''' name, and otherwise the plain text "Job Failed" is returned. Values are inserted into the
	''' markup as they are.
	''' </summary>
	Public ReadOnly Property OutputHref() As String
		Get
			Dim sb As StringBuilder = New StringBuilder
			' For HistoryID "abc" this produces <a
			' href="javascript:openLog('ScheduleError.aspx?ID=abc')">View Error</a>.
			If Status = "Failed" Then
				sb.Append("<a href=""")
				sb.Append("javascript:openLog('")
				sb.Append("ScheduleError.aspx?ID=")
				sb.Append(HistoryID)
				sb.Append("')""")
				sb.Append(">View Error</a>")
			ElseIf FileName.Length > 0 Then
				' For FileName "r.pdf", FolderID 4, FileType "PDF" and JobID 9 this produces <a
				' href="javascript:openScheduleWindow('r.pdf', '4', 'PDF', '9')">View Report</a>.
				' The integers are appended as text.
				sb.Append("<a href=""")
				sb.Append("javascript:openScheduleWindow('")
				sb.Append(FileName)
				sb.Append("', '")
				sb.Append(FolderID)
				sb.Append("', '")
				sb.Append(FileType)
				sb.Append("', '")
				sb.Append(JobID)
				sb.Append("')""")
				sb.Append(">View Report</a>")
			Else
				sb.Append("Job Failed")
			End If
			Return sb.ToString()
		End Get
	End Property

#End Region

#Region "Constructors"

	''' <summary>
	''' The Default Constructor.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' The Full Constructor.
	''' </summary>
	Public Sub New(ByVal historyID As String, ByVal jobID As Integer, ByVal fileName As String, ByVal fileType As String, _
	ByVal status As String, ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal scheduledStartTime As DateTime, ByVal executionTime As String, _
	ByVal emailedTo As String, ByVal currentInstance As String, _
	ByVal jobMessage As String, ByVal folderID As Integer, ByVal jobDescription As String, ByVal deleted As Boolean)
		' The property assignments happen in a different order from the parameters, but each one
		' sets a separate field, so the order has no effect.
		MyBase.New()
		Me.HistoryID = historyID
		Me.JobID = jobID
		Me.FileName = fileName
		Me.FileType = fileType
		Me.Status = status
		Me.StartTime = startTime
		Me.ScheduledStartTime = scheduledStartTime
		Me.EndTime = endTime
		Me.ExecutionTime = executionTime
		Me.EmailedTo = emailedTo
		Me.CurrentInstance = currentInstance
		Me.JobMessage = jobMessage
		Me.FolderID = folderID
		Me.JobDescription = jobDescription
		Me.Deleted = deleted
	End Sub

#End Region

#Region "Methods"

	''' <summary>
	''' Creates a ScheduleHistory BizObject from a ScheduleHistoryDetails object.
	''' </summary>
	Private Shared Function GetScheduleHistoryFromScheduleHistoryDetails(ByVal record As ScheduleHistoryDetails) As ScheduleHistory

		' A missing record maps to Nothing, so GetScheduleHistoryByHistoryID and
		' GetCurrentInstance can return Nothing.
		If IsNothing(record) Then
			Return Nothing
		Else
			Return New ScheduleHistory(record.HistoryID, record.JobID, record.FileName, record.FileType, _
				record.[Status], record.[StartTime], record.[EndTime], record.[ScheduledStartTime], record.ExecutionTime, _
				record.EmailedTo, record.CurrentInstance, _
				record.JobMessage, record.FolderID, record.JobDescription, record.Deleted)
		End If

	End Function

	''' <summary>
	''' Creates a List(Of ScheduleHistory) from a List(Of ScheduleHistoryDetails).
	''' </summary>
	Private Shared Function GetScheduleHistoryListFromScheduleHistoryDetailsList(ByVal recordset As List(Of ScheduleHistoryDetails)) As List(Of ScheduleHistory)
		' As with the group-job converter, the result keeps provider order and maps each Nothing
		' record to a Nothing entry.
		Dim BizObjects As List(Of ScheduleHistory) = New List(Of ScheduleHistory)

		For Each record As ScheduleHistoryDetails In recordset
			BizObjects.Add(GetScheduleHistoryFromScheduleHistoryDetails(record))
		Next
		Return BizObjects
	End Function

	''' <summary>
	''' Returns a ScheduleHistory object filled with the data taken from the database.
	''' </summary>
	<DataObjectMethodAttribute(DataObjectMethodType.Select, True)> _
	Public Shared Function GetScheduleHistoryByHistoryID(ByVal historyID As String) As ScheduleHistory

		' This lookup reads no cache, so every call goes to the provider, even when
		' GetCurrentInstance has cached the same record.
		Return GetScheduleHistoryFromScheduleHistoryDetails(SiteProvider.GeneralData.GetScheduleHistoryByID(historyID))
	End Function

	''' <summary>
	''' Both delete methods call this lookup to find a job's rows, files and history IDs before
	''' anything is removed. The DataObjectMethod attributes mark each method's kind for data-source
	''' designers, and True marks the default method of that kind.
	''' </summary>
	<DataObjectMethodAttribute(DataObjectMethodType.Select, False)> _
	Public Shared Function GetScheduleHistoryByJobID(ByVal jobID As Integer) As List(Of ScheduleHistory)

		' Not cached.
		Return GetScheduleHistoryListFromScheduleHistoryDetailsList(SiteProvider.GeneralData.GetScheduleHistoryByJobID(jobID))
	End Function

	<DataObjectMethodAttribute(DataObjectMethodType.[Select], False)> _
	Public Shared Function GetScheduleHistoryByFilename(ByVal fileName As String) As ScheduleHistory
		' Not cached.
		Return GetScheduleHistoryFromScheduleHistoryDetails(SiteProvider.GeneralData.GetScheduleHistoryByFilename(fileName))
	End Function

	''' <summary>
	''' This and the list lookups that follow pass provider rows straight through the list
	''' converter. Filtering and ordering come entirely from the provider call.
	''' </summary>
	<DataObjectMethodAttribute(DataObjectMethodType.Select, False)> _
	Public Shared Function GetFailedScheduleHistory() As List(Of ScheduleHistory)

		' Not cached.
		Return GetScheduleHistoryListFromScheduleHistoryDetailsList(SiteProvider.GeneralData.GetFailedScheduleHistory())
	End Function
	<DataObjectMethodAttribute(DataObjectMethodType.Select, False)> _
	Public Shared Function GetScheduleJobQueue() As List(Of ScheduleHistory)

		' Not cached.
		Return GetScheduleHistoryListFromScheduleHistoryDetailsList(SiteProvider.GeneralData.GetScheduleJobQueue())
	End Function
	<DataObjectMethodAttribute(DataObjectMethodType.Select, False)> _
	Public Shared Function GetQueuedJobs() As List(Of ScheduleHistory)

		' Not cached.
		Return GetScheduleHistoryListFromScheduleHistoryDetailsList(SiteProvider.GeneralData.GetQueuedJobs())
	End Function

	<DataObjectMethodAttribute(DataObjectMethodType.Select, False)> _
	Public Shared Function GetRunningJobsByJobID(ByVal jobID As Integer) As List(Of ScheduleHistory)

		' Not cached.
		Return GetScheduleHistoryListFromScheduleHistoryDetailsList(SiteProvider.GeneralData.GetRunningJobsByJobID(jobID))
	End Function

	<DataObjectMethodAttribute(DataObjectMethodType.Select, False)> _
	Public Shared Function GetRecentlyRunJobsByJobID(ByVal jobID As Integer) As List(Of ScheduleHistory)

		' Not cached.
		Return GetScheduleHistoryListFromScheduleHistoryDetailsList(SiteProvider.GeneralData.GetRecentlyRunJobsByJobID(jobID))
	End Function

	<DataObjectMethodAttribute(DataObjectMethodType.Select, False)> _
	Public Shared Function GetQueuedOnDemandJobs() As List(Of ScheduleHistory)

		' Not cached.
		Return GetScheduleHistoryListFromScheduleHistoryDetailsList(SiteProvider.GeneralData.GetQueuedOnDemandJobs())
	End Function

	<DataObjectMethodAttribute(DataObjectMethodType.Select, False)> _
	Public Shared Function GetScheduleLastJobsRun() As List(Of ScheduleHistory)

		' Not cached.
		Return GetScheduleHistoryListFromScheduleHistoryDetailsList(SiteProvider.GeneralData.GetScheduleLastJobsRun())
	End Function
	<DataObjectMethodAttribute(DataObjectMethodType.Select, False)> _
	Public Shared Function GetScheduleJobsRunToday() As List(Of ScheduleHistory)

		' Not cached.
		Return GetScheduleHistoryListFromScheduleHistoryDetailsList(SiteProvider.GeneralData.GetScheduleJobsRunToday())
	End Function

	<DataObjectMethodAttribute(DataObjectMethodType.Select, False)> _
	Public Shared Function GetCurrentInstance(ByVal historyID As String) As String

		' Cache.
		Dim key As String = "scheduleHistory_HistoryID" & historyID
		' The whole record is cached under the history ID, but only its CurrentInstance is returned.
		' Inserts, deletes and current-instance updates for that history ID purge this key.
		If Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(key)) Then
			' A cached record answers without a provider call. A cached Nothing is treated as a
			' miss because of the IsNothing check.
			Return CType(BizObject.Cache(key), ScheduleHistory).CurrentInstance
		End If
		' END Cache.


		Dim record As ScheduleHistoryDetails = SiteProvider.GeneralData.GetScheduleHistoryByID(historyID)
		' A missing history ID leaves this as Nothing. It is still passed to CacheData before the
		' Nothing check below.
		Dim history As ScheduleHistory = GetScheduleHistoryFromScheduleHistoryDetails(record)

		' Cache.
		CacheData(key, history)
		' END Cache.

		If IsNothing(history) Then
			Return Nothing
		End If
		Return history.CurrentInstance
	End Function

	''' <summary>
	''' Inserts a ScheduleHistory object.
	''' </summary>
	<DataObjectMethodAttribute(DataObjectMethodType.Insert, False)> _
	Public Shared Function InsertScheduleHistoryQueue(ByVal historyID As String, ByVal jobID As Integer, ByVal fileType As String, ByVal status As String, ByVal scheduledStartTime As DateTime) As Integer
		' A queued entry carries only the ID, job, file type, status and scheduled start. The
		' final False argument is fixed for every queued insert.
		Dim result As Integer = SiteProvider.GeneralData.InsertScheduleHistoryQueue(historyID, jobID, fileType, status, scheduledStartTime, False)

		' Cache.
		BizObject.PurgeCacheItems("scheduleHistory_HistoryID" & historyID.ToString())
		' Both the per-history key and the per-job key are purged, because the new row belongs to
		' both.
		BizObject.PurgeCacheItems("scheduleHistory_JobID" & jobID.ToString())
		' END Cache.

		Return result
	End Function


	<DataObjectMethodAttribute(DataObjectMethodType.Insert, True)> _
	Public Shared Function InsertScheduleHistory(ByVal historyID As String, ByVal jobID As Integer, ByVal fileName As String, _
	ByVal fileType As String, ByVal status As String, _
	ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal executionTime As String, _
	ByVal emailedTo As String, ByVal currentInstance As String, _
	ByVal jobMessage As String, ByVal folderID As Integer, ByVal deleted As Boolean) As Integer
		' The job-level instance update runs before the insert, so the new row does not exist yet
		' when it runs.
		UpdateCurrentInstance(jobID)
		' The scheduled start time is passed as Nothing, which for a DateTime is
		' DateTime.MinValue, and the job description is an empty string. The full constructor's
		' other fields come from the parameters.
		Dim newDetails As ScheduleHistoryDetails = New ScheduleHistoryDetails(historyID, jobID, _
																		fileName, fileType, status, _
																		startTime, endTime, Nothing, executionTime, _
																		emailedTo, currentInstance, _
																		jobMessage, folderID, "", deleted)
		Dim result As Integer = SiteProvider.GeneralData.InsertScheduleHistory(newDetails)

		' Cache.
		BizObject.PurgeCacheItems("scheduleHistory_HistoryID" & historyID.ToString())
		BizObject.PurgeCacheItems("scheduleHistory_JobID" & jobID.ToString())
		' END Cache.

		Return result
	End Function

	''' <summary>
	''' This overload updates by history ID. The job ID is used only to build the per-job cache key
	''' for the purge.
	''' </summary>
	<DataObjectMethodAttribute(DataObjectMethodType.Update, True)> _
Public Shared Function UpdateCurrentInstance(ByVal historyID As String, ByVal jobID As Integer) As Integer
		Dim result As Integer = SiteProvider.GeneralData.UpdateCurrentInstance(historyID)

		' Cache.
		BizObject.PurgeCacheItems("scheduleHistory_HistoryID" & historyID)
		BizObject.PurgeCacheItems("scheduleHistory_JobID" & jobID.ToString())
		' END Cache.

		Return result
	End Function

	<DataObjectMethodAttribute(DataObjectMethodType.Update, False)> _
	Public Shared Function UpdateCurrentInstance(ByVal jobID As Integer) As Integer
		' This overload updates by job ID alone, so only the per-job key can be purged.
		Dim result As Integer = SiteProvider.GeneralData.UpdateCurrentInstance(jobID)

		' Cache.
		BizObject.PurgeCacheItems("scheduleHistory_JobID" & jobID.ToString())
		' END Cache.

		Return result
	End Function

	''' <summary>
	''' Only the history ID is passed in, and the purge uses the bare "scheduleHistory" string
	''' rather than a per-history key.
	''' </summary>
	<DataObjectMethodAttribute(DataObjectMethodType.Update, False)> _
	Public Shared Function UpdateStatus(ByVal historyID As String, ByVal status As String) As Integer
		Dim result As Integer = SiteProvider.GeneralData.UpdateScheduleHistoryStatus(historyID, status)

		' Cache.
		BizObject.PurgeCacheItems("scheduleHistory")
		' END Cache.

		Return result
	End Function
	<DataObjectMethodAttribute(DataObjectMethodType.Update, False)> _
	Public Shared Function UpdateAfterCompletion(ByVal historyID As String, ByVal jobID As Integer, ByVal fileName As String, ByVal status As String, ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal executionTime As String, ByVal emailedTo As String, ByVal jobMessage As String) As Integer
		' Only a "Success" result runs the job-level instance update, and it runs before the
		' completion fields are written. A "Failed" run skips it.
		If status = "Success" Then
			UpdateCurrentInstance(jobID)
		End If
		' The scheduled start time and folder are not part of this update. The provider receives
		' only the run results listed here.
		Dim result As Integer = SiteProvider.GeneralData.UpdateScheduleHistoryOnCompletion(historyID, fileName, status, startTime, endTime, executionTime, emailedTo, jobMessage)

		' Cache.
		BizObject.PurgeCacheItems("scheduleHistory")
		' END Cache.

		Return result
	End Function
	''' <summary>.
	''' Deletes a ScheduleHistory object by JobID.
	''' </summary>
	<DataObjectMethodAttribute(DataObjectMethodType.Delete, False)> _
	Public Shared Function DeleteScheduleHistoryByJobID(ByVal jobID As Integer) As Boolean
		' The rows are read before anything is deleted because their file names and history IDs
		' are needed after the database rows are gone.
		Dim bizObjects As List(Of ScheduleHistory) = GetScheduleHistoryByJobID(jobID)
		For Each sh As ScheduleHistory In bizObjects
			' An empty file name makes the path end at the output folder. FileInfo.Exists is False
			' for a directory, so nothing is deleted in that case.
			DeleteFile(sh.FileName)

			' Cache.
			BizObject.PurgeCacheItems("scheduleHistory_HistoryID" & sh.HistoryID)
			' END Cache.
		Next

		' Log rows for the job are removed before its history rows. The provider's result for the
		' history delete becomes the return value.
		ScheduleLog.DeleteScheduleLogByJobID(jobID)
		Dim result As Boolean = SiteProvider.GeneralData.DeleteScheduleHistoryByJobID(jobID)

		' Cache.
		BizObject.PurgeCacheItems("scheduleHistory_JobID" & jobID.ToString())
		' END Cache.

		Return result
	End Function

	<DataObjectMethodAttribute(DataObjectMethodType.Delete, True)> _
	Public Shared Function DeleteScheduleHistoryByHistoryID(ByVal historyID As String) As Boolean
		' The record is loaded first so its file name, job ID and current-instance flag are still
		' available after the row is deleted.
		Dim history As ScheduleHistory = GetScheduleHistoryByHistoryID(historyID)
		If history Is Nothing Then
			' The logger is built with empty arguments, and only a comment line is written before
			' the method goes on to return False.
			Dim logger As New Log("", "", "")
			logger.WriteComment("Scheduled History Not Found")
		End If
		If (Not history Is Nothing) Then

			' A file delete is tried only for a name that still has characters after trimming.
			If history.FileName.Trim.Length > 0 Then
				DeleteFile(history.FileName)
			End If

			' Logs go first, then the history row, then both cache keys. The provider's delete
			' result is not checked, so True is returned once a record was found.
			ScheduleLog.DeleteScheduleLogByHistoryID(historyID)
			SiteProvider.GeneralData.DeleteScheduleHistoryByID(historyID)

			' Cache.
			BizObject.PurgeCacheItems("scheduleHistory_HistoryID" & historyID)
			BizObject.PurgeCacheItems("scheduleHistory_JobID" & history.JobID.ToString())
			' END Cache.

			If history.CurrentInstance = "Y" Then
				' This runs after the row is gone, using the job ID captured before deletion.
				' Only a deleted row flagged "Y" triggers it. The newest remaining successful run
				' of the job becomes its current instance.
				For Each remaining As ScheduleHistory In GetScheduleHistoryByJobID(history.JobID)
					' Exit For stops the loop at the first successful row, so at most one row is
					' promoted. If no remaining row has status "Success", none is promoted.
					If remaining.Status = "Success" Then
						UpdateCurrentInstance(remaining.HistoryID, history.JobID)
						Exit For
					End If
				Next
			End If
			Return True

		End If

		' This is reached only when no record exists for the history ID.
		Return False
	End Function

	Public Shared Sub DeleteFile(ByVal FileName As String)
		' The full path is the BasePath app setting followed by "\Data\ScheduledOutput\" and the
		' file name, joined with no check on separators. For BasePath "D:\App" and "r.pdf" the
		' path is "D:\App\Data\ScheduledOutput\r.pdf".
		Dim fileLocation As String = System.Configuration.ConfigurationManager.AppSettings("BasePath") & "\Data\ScheduledOutput\" & FileName
		Dim scheduleFile As IO.FileInfo = New IO.FileInfo(fileLocation)
		' A missing file is skipped without error, so history deletes go on when output files are
		' already gone.
		If scheduleFile.Exists Then
			scheduleFile.Delete()
		End If
	End Sub

#End Region

End Class
