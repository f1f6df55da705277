' Carries one job's monthly schedule settings (type, day, variable interval and target) and moves
' them between callers and SiteProvider.GeneralData, converting to and from
' MonthlyScheduleDetails. Reads go through GetMonthlyScheduleByID, which caches per job under a
' key built from the job ID. The insert, update and delete methods write through the provider and
' then purge that same per-job key, so the next read refetches. UpdateMonthlySchedule acts as an
' upsert and uses the read path to choose between updating and inserting.
Imports System.Collections.Generic
Imports System.ComponentModel

Imports JalnoNix

#Region "MonthlySchedule"

''' <summary>
''' Represents a MonthlySchedule
''' </summary>
<DataObject()>
Public Class MonthlySchedule
    Inherits RSBase
    '
#Region "Variables and Properties"

    Private _MonthlyType As Integer
    Public Property MonthlyType() As Integer
        Get
            Return _MonthlyType
        End Get
        Set(ByVal value As Integer)
            _MonthlyType = value
        End Set
    End Property

    Private _MonthlyDay As Integer
    Public Property MonthlyDay() As Integer
        Get
            Return _MonthlyDay
        End Get
        Set(ByVal value As Integer)
            _MonthlyDay = value
        End Set
    End Property

    Private _VariableInterval As Integer
    Public Property VariableInterval() As Integer
        Get
            Return _VariableInterval
        End Get
        Set(ByVal value As Integer)
            _VariableInterval = value
        End Set
    End Property

    Private _VariableTarget As Integer
    Public Property VariableTarget() As Integer
        Get
            Return _VariableTarget
        End Get
        Set(ByVal value As Integer)
            _VariableTarget = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(
        ByVal jobID As Integer,
        ByVal monthlyType As Integer,
        ByVal monthlyDay As Integer,
        ByVal variableInterval As Integer,
        ByVal variableTarget As Integer)
        ' The job ID is stored in the inherited ID property, so a schedule is identified by its
        ' job. Every cache key in this class is built from that same value.
        Me.ID = jobID
        Me.MonthlyType = monthlyType
        Me.MonthlyDay = monthlyDay
        Me.VariableInterval = variableInterval
        Me.VariableTarget = variableTarget
    End Sub

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Returns a MonthlySchedule object filled with the data taken from the MonthlySchedule
    ''' </summary>
    Private Shared Function _
        GetMonthlyScheduleFromMonthlyScheduleDetails(ByVal record As MonthlyScheduleDetails) As MonthlySchedule

        ' A missing record maps to Nothing rather than to an empty schedule, so callers of
        ' GetMonthlyScheduleByID must check for Nothing.
        If IsNothing(record) Then
            Return Nothing
        Else
            Return New MonthlySchedule(
                record.ID,
                record.MonthlyType,
                record.MonthlyDay,
                record.VariableInterval,
                record.VariableTarget)
        End If
    End Function

    ''' <summary>
    ''' Returns a list of MonthlySchedule objects filled with the data taken from the MonthlySchedule
    ''' </summary>
    Private Shared Function _
        GetMonthlyScheduleListFromMonthlyScheduleDetailsList(
            ByVal recordset As List(Of MonthlyScheduleDetails)) As List(Of MonthlySchedule)
        '
        Dim results As New List(Of MonthlySchedule)
        ' The recordset must not be Nothing, or For Each throws. Nothing entries inside it become
        ' Nothing entries in the result.
        For Each r As MonthlyScheduleDetails In recordset
            results.Add(GetMonthlyScheduleFromMonthlyScheduleDetails(r))
        Next r

        Return results
    End Function

    ''' <summary>
    ''' Returns a MonthlySchedule object.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)>
    Public Shared Function GetMonthlyScheduleByID(ByVal jobID As Integer) As MonthlySchedule
        ' Keys are per job. For example, jobID 42 gives "monthlySchedule_ID42", the same string
        ' the write methods pass to PurgeCacheItems.
        Dim cacheKey As String = "monthlySchedule_ID" & jobID

        If Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            ' A cached Nothing is treated as a miss, so a job with no stored schedule is looked up
            ' in the provider on every call.
            Return DirectCast(Cache(cacheKey), MonthlySchedule)
        Else
            Dim result As MonthlySchedule =
                    GetMonthlyScheduleFromMonthlyScheduleDetails(SiteProvider.GeneralData.GetMonthlyScheduleByID(jobID))

            ' The result can be Nothing here when the provider finds no row. It is still handed to
            ' CacheData.
            CacheData(cacheKey, result)

            Return result
        End If
    End Function

    ''' <summary>
    ''' Inserts a MonthlySchedule to the rs.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Insert, True)>
    Public Shared Function InsertMonthlySchedule(ByVal record As MonthlySchedule) As Integer
        ' The details are copied field by field from the caller's object, so record must not be
        ' Nothing.
        Dim details As New MonthlyScheduleDetails(
                record.ID,
                record.MonthlyType,
                record.MonthlyDay,
                record.VariableInterval,
                record.VariableTarget)
        '
        Dim result As Integer = SiteProvider.GeneralData.InsertMonthlySchedule(details)

        ' Purging this job's key stops a later GetMonthlyScheduleByID from returning a value
        ' cached before the insert.
        PurgeCacheItems("monthlySchedule_ID" & record.ID)

        Return result
    End Function

    ''' <summary>
    ''' Updates a MonthlySchedule.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Update, True)>
    Public Shared Function UpdateMonthlySchedule(ByVal record As MonthlySchedule) As Boolean
        '
        Dim success As Boolean = True
        '
        Dim details As New MonthlyScheduleDetails(
                record.ID,
                record.MonthlyType,
                record.MonthlyDay,
                record.VariableInterval,
                record.VariableTarget)
        '
        Dim detailsInDB As MonthlySchedule = GetMonthlyScheduleByID(record.ID)

        ' If this record that is being updated actually exists in the database,
        ' then it should be updated.
        If detailsInDB IsNot Nothing AndAlso detailsInDB.ID > 0 Then
            ' The existence check above goes through GetMonthlyScheduleByID, so it may be answered
            ' from the cache rather than the store. On this branch the provider's Boolean becomes
            ' the result.
            success = SiteProvider.GeneralData.UpdateMonthlySchedule(details)
        Else
            ' The insert counts as successful only when its return value is greater than 0.
            success = SiteProvider.GeneralData.InsertMonthlySchedule(details) > 0
        End If

        ' Purged on both branches, so the next read of this job sees the updated or inserted row.
        PurgeCacheItems("monthlySchedule_ID" & record.ID)

        Return success
    End Function

    ''' <summary>
    ''' Deletes a MonthlySchedule from the rs.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete, True)>
    Public Shared Function DeleteMonthlyScheduleByID(ByVal id As Integer) As Boolean
        ' The provider's Boolean is returned unchanged. The key for this id is purged whatever
        ' that result is.
        Dim result As Boolean = SiteProvider.GeneralData.DeleteMonthlyScheduleByID(id)

        PurgeCacheItems("monthlySchedule_ID" & id)

        Return result
    End Function

#End Region
End Class

#End Region
