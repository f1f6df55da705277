' Loads ScheduleHistory rows, selected by status and job, into an in-memory list that callers
' enumerate. Each public Get method runs one query through SQLHelper and advances the reader row
' by row. It hands each row to GetFromDataReader, which maps it to a ScheduleHistory and appends
' it with Add. A Finally block closes the reader even if mapping fails. No Get method clears the
' list, so calling several on one instance joins their results in call order.
Imports System.Data.OleDb

''' <summary>
''' Count, IsSynchronized and SyncRoot delegate to the inner ArrayList; CopyTo throws on every call,
''' so items are read by enumeration.
''' </summary>
Public Class ScheduleHistoryCollection 
	Implements ICollection

	' ArrayList to hold the ScheduleHistory objects
	Private m_ScheduleHistories As ArrayList = New ArrayList()
    ''' <summary>
    ''' PageSize defaults to 10 and CurrentPage to 1; the Get methods here read every matching row
    ''' without consulting either value.
    ''' </summary>
    Private m_PageSize As Integer = 10
    Private m_CurrentPage As Integer = 1

	Public ReadOnly Property Count() As Integer Implements ICollection.Count
		Get
			Return m_ScheduleHistories.Count
		End Get
	End Property

	Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
		Get
			Return m_ScheduleHistories.IsSynchronized
		End Get
	End Property

	Public Property PageSize() As Integer
		Get
			Return m_PageSize
		End Get
		Set(ByVal Value As Integer)
			m_PageSize = Value
		End Set
	End Property

	Public Property CurrentPage() As Integer
		Get
			Return m_CurrentPage
		End Get
		Set(ByVal Value As Integer)
			m_CurrentPage = Value
		End Set
	End Property

	Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
		Throw New Exception("This method is not supported in this implementation")
	End Sub

	Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
		Get
			Return m_ScheduleHistories.SyncRoot
		End Get
	End Property

	Public Sub Add(ByVal ScheduleHistory As ScheduleHistory)
		m_ScheduleHistories.Add(ScheduleHistory)
	End Sub

	Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
		Return m_ScheduleHistories.GetEnumerator()
	End Function

    ''' <summary>
    ''' Returns rows earliest ScheduledStartTime first, so the first item enumerated is the one due
    ''' soonest.
    ''' </summary>
    Public Sub GetQueuedOnDemandJobs()

        Dim dataReader As OleDbDataReader = SQLHelper.GetDataReader("SELECT ScheduleHistory.* FROM ScheduleHistory " + _
                "WHERE Status = 'QueuedOnDemand' ORDER BY ScheduledStartTime")
        Try
            Do While dataReader.Read()
                Me.GetFromDataReader(dataReader)
            Loop
        Finally
            dataReader.Close()
        End Try

    End Sub

    ''' <summary>
    ''' The Status match is exact, so rows with 'QueuedOnDemand' are not included; order is again
    ''' earliest ScheduledStartTime first.
    ''' </summary>
    Public Sub GetQueuedJobs()

        Dim dataReader As OleDbDataReader = SQLHelper.GetDataReader("SELECT ScheduleHistory.* FROM ScheduleHistory " + _
                "WHERE Status = 'Queued' ORDER BY ScheduledStartTime")
        Try
            Do While dataReader.Read()
                Me.GetFromDataReader(dataReader)
            Loop
        Finally
            dataReader.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Lists one job's rows whose status is 'Running', oldest scheduled first; an empty collection
    ''' means that no such row exists.
    ''' </summary>
    Public Sub GetRunningJobsByJobID(jobID As Integer)
        Dim dataReader As OleDbDataReader = SQLHelper.GetDataReader("SELECT ScheduleHistory.* FROM ScheduleHistory " +
                "WHERE Status = 'Running' AND JobID = " & jobID & " ORDER BY ScheduledStartTime ASC")
        Try
            Do While dataReader.Read()
                Me.GetFromDataReader(dataReader)
            Loop
        Finally
            dataReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Picks one job's successful runs whose EndTime is later than 45 minutes before the local time
    ''' from Now, newest first. Example: called at 10:00, it returns successes ending after 09:15,
    ''' and one ending exactly at 09:15 is excluded by the strict &gt;.
    ''' </summary>
    Public Sub GetRecentlyRunJobsByJobID(jobID As Integer)
        Dim dataReader As OleDbDataReader = SQLHelper.GetDataReader("SELECT ScheduleHistory.* FROM ScheduleHistory " +
                "WHERE Status = 'Success' AND JobID = " & jobID & " AND EndTime > " & Common.FormatDate(Now().AddMinutes(-45), True) & " ORDER BY EndTime DESC")
        Try
            Do While dataReader.Read()
                Me.GetFromDataReader(dataReader)
            Loop
        Finally
            dataReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Maps only the reader's current row and never calls Read. JobID goes through CInt, so a NULL
    ''' there throws, while a NULL HistoryID becomes an empty string through DBNull.ToString. Other
    ''' NULL columns become an empty string or DateTime.MinValue, so a row from InsertJobIntoQueue
    ''' with FileName and StartTime unset loads without error.
    ''' </summary>
    Private Sub GetFromDataReader(ByVal DataReader As OleDbDataReader)
		Dim ScheduleHistory As ScheduleHistory

		ScheduleHistory = New ScheduleHistory()
        ScheduleHistory.HistoryID = DataReader.Item("HistoryID").ToString()
        ScheduleHistory.JobID = CInt(DataReader.Item("JobID"))
        If Not IsDBNull(DataReader.Item("FileName")) Then
            ScheduleHistory.FileName = DataReader.Item("FileName").ToString()
        Else
            ScheduleHistory.FileName = ""
        End If

        If Not IsDBNull(DataReader.Item("FileType")) Then
            ScheduleHistory.FileType = DataReader.Item("FileType").ToString
        Else
            ScheduleHistory.FileType = ""
        End If

        If Not IsDBNull(DataReader.Item("Status")) Then
            ScheduleHistory.Status = DataReader.Item("Status").ToString
        Else
            ScheduleHistory.Status = ""
        End If

        If Not IsDBNull(DataReader.Item("StartTime")) Then
            ScheduleHistory.StartTime = CDate(DataReader.Item("StartTime"))
        Else
            ScheduleHistory.StartTime = DateTime.MinValue
        End If

        If Not IsDBNull(DataReader.Item("EndTime")) Then
            ScheduleHistory.EndTime = CDate(DataReader.Item("EndTime"))
        Else
            ScheduleHistory.EndTime = DateTime.MinValue
        End If

        If Not IsDBNull(DataReader.Item("ExecutionTime")) Then
            ScheduleHistory.ExecutionTime = DataReader.Item("ExecutionTime").ToString
        Else
            ScheduleHistory.ExecutionTime = ""
        End If

        If Not IsDBNull(DataReader.Item("EmailedTo")) Then
            ScheduleHistory.EmailedTo = DataReader.Item("EmailedTo").ToString
        Else
            ScheduleHistory.EmailedTo = ""
        End If

        If Not IsDBNull(DataReader.Item("CurrentInstance")) Then
            ScheduleHistory.CurrentInstance = DataReader.Item("CurrentInstance").ToString
        Else
            ScheduleHistory.CurrentInstance = ""
        End If

        If Not IsDBNull(DataReader.Item("JobMessage")) Then
            ScheduleHistory.JobMessage = DataReader.Item("JobMessage").ToString
        Else
            ScheduleHistory.JobMessage = ""
        End If

        If Not IsDBNull(DataReader.Item("ScheduledStartTime")) Then
            ScheduleHistory.ScheduledStartTime = CDate(DataReader.Item("ScheduledStartTime"))
        Else
            ScheduleHistory.ScheduledStartTime = DateTime.MinValue
        End If

        Me.Add(ScheduleHistory)

    End Sub

End Class
