' Holds a list of ScheduleGroup objects and fills it from the ScheduleGroups table. GetFromDB runs
' the query through SQLHelper and passes the open reader to LoadFromDataReader, which builds one
' ScheduleGroup per row and appends it through Add; the reader is then closed. Count,
' IsSynchronized, SyncRoot and GetEnumerator pass straight through to the inner ArrayList, so
' enumeration yields groups in the order they were added.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Data.OleDb
Imports System.Web

Public Class ScheduleGroupCollection
    Implements ICollection

    'Private work variables
    Private _ScheduledGroups As ArrayList

    ' Get the Count property
    Public ReadOnly Property Count() As Integer _
    Implements ICollection.Count
        Get
            Return _ScheduledGroups.Count
        End Get
    End Property

    ' Get the IsSynchronized property
    Public ReadOnly Property IsSynchronized() As Boolean _
    Implements ICollection.IsSynchronized
        Get
            Return _ScheduledGroups.IsSynchronized
        End Get
    End Property

    ' Get the SyncRoot property
    Public ReadOnly Property SyncRoot() As Object _
    Implements ICollection.SyncRoot
        Get
            Return _ScheduledGroups.SyncRoot
        End Get
    End Property

    'Init Methods
    Public Sub New()
        ' Init the array
        _ScheduledGroups = New ArrayList()
    End Sub

    ''' <summary>
    ''' Appends without checking for duplicates or Nothing; both the database loader and outside
    ''' callers add items here.
    ''' </summary>
    Public Sub Add(ByVal ScheduleGroup As ScheduleGroup)
        _ScheduledGroups.Add(ScheduleGroup)
    End Sub

    ''' <summary>
    ''' Loads every group sorted by GroupDescription and appends it to what the list already holds,
    ''' so calling this twice on the same instance leaves each group in the list twice.
    ''' </summary>
    Public Sub GetFromDB()
        'Used by the Schedule Groups page
        Dim SQLSelect As String = "SELECT ScheduleGroups.* FROM ScheduleGroups " _
                                   & "ORDER BY GroupDescription "

        Dim rdr As OleDbDataReader = SQLHelper.GetDataReader(SQLSelect)
        ' The Finally closes the reader even when a column conversion inside LoadFromDataReader
        ' throws partway through the rows.
        Try
            LoadFromDataReader(rdr)
        Finally
            rdr.Close()
        End Try
    End Sub

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) _
    Implements ICollection.CopyTo
        ' Every call throws, so callers must copy items by enumerating instead.
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    ' Get the enumerator for the current ArrayList object
    Public Function GetEnumerator() As System.Collections.IEnumerator _
    Implements ICollection.GetEnumerator
        Return _ScheduledGroups.GetEnumerator()
    End Function

    Private Sub LoadFromDataReader(ByVal DataReader As OleDbDataReader)
        ' Read returns False once the rows run out, so an empty table adds nothing and leaves the
        ' list as it was.
        While (DataReader.Read())
            Dim SG As New ScheduleGroup()
            ' GroupID, IsEmailReport, IsOutputMerged and UseEachUserInRole are assigned without an
            ' IsDBNull check, so each row must hold a value in them; for the other columns a null
            ' leaves the ScheduleGroup's own default in place.
            SG.GroupID = DataReader.Item("GroupID")

            If Not IsDBNull(DataReader.Item("GroupDescription")) Then
                SG.GroupDescription = DataReader.Item("GroupDescription").ToString
            End If

            If Not IsDBNull(DataReader.Item("RoleID")) Then
                SG.RoleID = DataReader.Item("RoleID")
            End If

            If Not IsDBNull(DataReader.Item("FrequencyID")) Then
                SG.FrequencyID = DataReader.Item("FrequencyID")
                ' The monthly settings are read only for Monthly or Quarterly groups; for any
                ' other frequency, or a null FrequencyID, those four properties stay at their
                ' defaults and the columns are not read.
                If SG.FrequencyID = ScheduleGroup.Frequency.Monthly Or SG.FrequencyID = ScheduleGroup.Frequency.Quarterly Then
                    SG.MonthlyTypeID = CInt(DataReader.Item("MonthlyType"))
                    SG.MonthlyDay = DataReader.Item("MonthlyDay")
                    SG.VariableIntervalID = CInt(DataReader.Item("VariableInterval"))
                    SG.VariableTargetID = CInt(DataReader.Item("VariableTarget"))
                End If
            End If

            If Not IsDBNull(DataReader.Item("StartDate")) Then
                SG.StartDate = DataReader.Item("StartDate")
            End If

            If Not IsDBNull(DataReader.Item("EndDate")) Then
                SG.EndDate = DataReader.Item("EndDate")
            End If

            If Not IsDBNull(DataReader.Item("StartTimeHour")) Then
                SG.StartTimeHour = DataReader.Item("StartTimeHour")
            End If

            If Not IsDBNull(DataReader.Item("StartTimeMinute")) Then
                SG.StartTimeMinute = DataReader.Item("StartTimeMinute")
            End If

            If Not IsDBNull(DataReader.Item("StartTimeAmPm")) Then
                SG.StartTimeAmPm = DataReader.Item("StartTimeAmPm").ToString
            End If

            If Not IsDBNull(DataReader.Item("LastExecutionDate")) Then
                SG.LastExecutionDate = DataReader.Item("LastExecutionDate")
            End If


            SG.IsEmailReport = DataReader.Item("IsEmailReport")

            If Not IsDBNull(DataReader.Item("SendMailTo")) Then
                SG.SendMailTo = DataReader.Item("SendMailTo").ToString
            End If

            If Not IsDBNull(DataReader.Item("MailFrom")) Then
                SG.MailFrom = DataReader.Item("MailFrom").ToString
            End If

            If Not IsDBNull(DataReader.Item("MailSubject")) Then
                SG.MailSubject = DataReader.Item("MailSubject").ToString
            End If

            If Not IsDBNull(DataReader.Item("MailBody")) Then
                SG.MailBody = DataReader.Item("MailBody").ToString
            End If

            If Not IsDBNull(DataReader.Item("DaysToRun")) Then
                SG.DaysToRun = DataReader.Item("DaysToRun").ToString
            End If

            SG.MergeOutput = DataReader.Item("IsOutputMerged")
            SG.UseEachUserInRole = DataReader.Item("UseEachUserInRole")

            Me.Add(SG)
        End While
    End Sub
End Class
