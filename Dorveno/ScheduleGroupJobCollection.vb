' Holds the jobs linked to one schedule group as ScheduleGroupJob objects. GetFromDB queries the
' link table joined to ScheduleJobs, and LoadFromDataReader turns each row into a new object that
' is appended through Add. The ICollection members forward to the inner ArrayList, except CopyTo,
' which throws on every call.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Data.OleDb

Public Class ScheduleGroupJobCollection
    Implements ICollection

    'Private work variables
    Private _ScheduledGroupJobs As ArrayList

    ' Get the Count property
    Public ReadOnly Property Count() As Integer _
    Implements ICollection.Count
        Get
            Return _ScheduledGroupJobs.Count
        End Get
    End Property

    ' Get the IsSynchronized property
    Public ReadOnly Property IsSynchronized() As Boolean _
    Implements ICollection.IsSynchronized
        Get
            Return _ScheduledGroupJobs.IsSynchronized
        End Get
    End Property

    ' Get the SyncRoot property
    Public ReadOnly Property SyncRoot() As Object _
    Implements ICollection.SyncRoot
        Get
            Return _ScheduledGroupJobs.SyncRoot
        End Get
    End Property

    'Init Methods
    Public Sub New()
        ' Init the array
        _ScheduledGroupJobs = New ArrayList()
    End Sub

    Public Sub Add(ByVal ScheduleGroupJob As ScheduleGroupJob)
        _ScheduledGroupJobs.Add(ScheduleGroupJob)
    End Sub

    ''' <summary>
    ''' Only links whose JobID exists in ScheduleJobs come back, because the inner join drops the
    ''' rest; results are appended, so reloading the same instance duplicates its entries.
    ''' </summary>
    Public Sub GetFromDB(ByVal GroupID As Integer)
        Dim SQLSelect As String = "SELECT ScheduleGroupJobs.*, ScheduleJobs.JobDescription FROM ScheduleGroupJobs INNER JOIN ScheduleJobs ON ScheduleGroupJobs.JobID = ScheduleJobs.JobID " & _
                                  "WHERE GroupID = " & GroupID
        Dim rdr As OleDbDataReader = SQLHelper.GetDataReader(SQLSelect)
        LoadFromDataReader(rdr)
        rdr.Close()
    End Sub

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) _
    Implements ICollection.CopyTo
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    ' Get the enumerator for the current ArrayList object
    Public Function GetEnumerator() As System.Collections.IEnumerator _
    Implements ICollection.GetEnumerator
        Return _ScheduledGroupJobs.GetEnumerator()
    End Function

    Private Sub LoadFromDataReader(ByVal DataReader As OleDbDataReader)
        ' A fresh ScheduleGroupJob per row keeps each row's values separate, unlike
        ' ScheduleGroupJob.GetFromDB, which overwrites one instance; when no rows match, the list
        ' is left unchanged.
        While (DataReader.Read())
            Dim groupJob As New ScheduleGroupJob()
            groupJob.GroupID = DataReader.Item("GroupID")
            groupJob.JobID = DataReader.Item("JobID")
            groupJob.JobDescription = DataReader.Item("JobDescription").ToString
            Me.Add(groupJob)
        End While
    End Sub
End Class
