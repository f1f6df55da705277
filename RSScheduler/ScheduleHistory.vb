' Holds one run record of a scheduled job and provides shared methods that read and write the
' ScheduleHistory table through OleDb. Each database method opens its own connection from the
' ConnectString app setting. The writers fit a lifecycle: InsertJobIntoQueue creates a queued row,
' UpdateStatus changes its status, and UpdateAfterCompletion fills in the outcome;
' InsertScheduleHistory writes a finished row in one step. CurrentInstance marks a job's latest
' successful run. Recording a success first resets the job's 'Y' rows to 'N' and then writes 'Y'
' on the new run, and the three-argument DeleteScheduleHistory promotes the newest remaining
' success.
Imports System.Data.OleDb
Imports System.Text
Imports System.Configuration
Imports System.IO

Public Class ScheduleHistory
	''' <summary>
	''' HistoryID is a string key supplied by the caller; no method here generates one.
	''' </summary>
	Private m_HistoryID As String = ""
	Private m_JobID As Integer = 0
	Private m_FileName As String = ""
	Private m_FileType As String = ""
	Private m_Status As String = ""
	''' <summary>
	''' DateTime.MinValue is the same "not set" value the collection stores for NULL dates.
	''' </summary>
	Private m_StartTime As DateTime = DateTime.MinValue
    Private m_EndTime As DateTime = DateTime.MinValue
	Private m_ExecutionTime As String = ""
	Private m_EmailedTo As String = ""
	''' <summary>
	''' Holds 'Y' for the job's current successful run and 'N' otherwise, as written below; a row
	''' never given a value reads back as an empty string.
	''' </summary>
	Private m_CurrentInstance As String = ""
	Private m_JobMessage As String = ""
    ''' <summary>
    ''' Only InsertJobIntoQueue writes the ScheduledStartTime column; InsertScheduleHistory leaves
    ''' it out, so those rows load with this default.
    ''' </summary>
    Private m_ScheduledStartTime As DateTime = DateTime.MinValue

	Public Property HistoryID() As String
		Get
			Return m_HistoryID
		End Get
		Set(ByVal Value As String)
			m_HistoryID = Value
		End Set
	End Property

	Public Property JobID() As Integer
		Get
			Return m_JobID
		End Get
		Set(ByVal Value As Integer)
			m_JobID = Value
		End Set
	End Property

	Public Property FileName() As String
		Get
			Return m_FileName
		End Get
		Set(ByVal Value As String)
			m_FileName = Value
		End Set
	End Property

	Public Property FileType() As String
		Get
			Return m_FileType
		End Get
		Set(ByVal Value As String)
			m_FileType = Value
		End Set
	End Property

	Public Property Status() As String
		Get
			Return m_Status
		End Get
		Set(ByVal Value As String)
			m_Status = Value
		End Set
	End Property

	Public Property StartTime() As DateTime
		Get
			Return m_StartTime
		End Get
		Set(ByVal Value As DateTime)
			m_StartTime = Value
		End Set
	End Property

	Public Property EndTime() As DateTime
		Get
			Return m_EndTime
		End Get
		Set(ByVal Value As DateTime)
			m_EndTime = Value
		End Set
	End Property

	Public Property ExecutionTime() As String
		Get
			Return m_ExecutionTime
		End Get
		Set(ByVal Value As String)
			m_ExecutionTime = Value
		End Set
	End Property

	Public Property EmailedTo() As String
		Get
			Return m_EmailedTo
		End Get
		Set(ByVal Value As String)
			m_EmailedTo = Value
		End Set
	End Property

	Public Property CurrentInstance() As String
		Get
			Return m_CurrentInstance
		End Get
		Set(ByVal Value As String)
			m_CurrentInstance = Value
		End Set
	End Property

	Public Property JobMessage() As String
		Get
			Return m_JobMessage
		End Get
		Set(ByVal Value As String)
			m_JobMessage = Value
		End Set
	End Property

    Public Property ScheduledStartTime() As DateTime
        Get
            Return m_ScheduledStartTime
        End Get
        Set(ByVal Value As DateTime)
            m_ScheduledStartTime = Value
        End Set
    End Property

	''' <summary>
	''' Returns an open reader whose connection closes when the reader closes, through
	''' CommandBehavior.CloseConnection. The caller therefore owns the reader and must close it to
	''' release the connection. Rows come newest EndTime first, and the Integer jobID is spliced in
	''' as a bare number, as in JobID = 42.
	''' </summary>
	Public Shared Function GetScheduleHistoryByJobID(jobID As Integer) As IDataReader
		Dim myConnection As OleDbConnection
		Dim myCommand As OleDbCommand
        Dim strConnection As String = ConfigurationManager.AppSettings("ConnectString")
        Dim strSQL As String = "SELECT * FROM ScheduleHistory WHERE JobID = " & CStr(jobID) & " ORDER BY EndTime DESC"

        myConnection = New OleDbConnection(strConnection)
        myCommand = New OleDbCommand(strSQL, myConnection)
        myCommand.CommandType = CommandType.Text

        myConnection.Open()
        Return myCommand.ExecuteReader(CommandBehavior.CloseConnection)
	End Function

    ''' <summary>
    ''' Requires a HistoryID that exists: with no matching row, ExecuteScalar returns Nothing and
    ''' the ToString call throws. A NULL Status comes back as an empty string.
    ''' </summary>
    Public Shared Function GetScheduleHistoryStatus(ByVal historyID As String) As String
		Dim myCommand As OleDbCommand
		Dim status As String
        Dim strConnection As String = ConfigurationManager.AppSettings("ConnectString")
        Dim strSQL As String = "SELECT Status FROM ScheduleHistory WHERE HistoryID = ?"

        Using myConnection As OleDbConnection = New OleDbConnection(strConnection)
            myCommand = New OleDbCommand(strSQL, myConnection)
            myCommand.CommandType = CommandType.Text
            ' OleDb binds parameters to the ? markers by position and ignores the name, so the
            ' order of the AddWithValue calls is what counts. Nothing is replaced by an empty
            ' string so that the parameter always carries a value.
            myCommand.Parameters.AddWithValue("@HistoryID", If(historyID, ""))

            myConnection.Open()
            status = myCommand.ExecuteScalar.ToString()
        End Using

        Return status
    End Function

    ''' <summary>
    ''' Clears the flag on all of one job's current runs and returns the number of rows changed, 0
    ''' if none were current. The String overload below does the opposite, setting 'Y' on one run,
    ''' so the type of the argument decides which effect happens.
    ''' </summary>
    Public Shared Function UpdateCurrentInstance(ByVal jobID As Integer) As Integer

        Dim myCommand As OleDbCommand
        Dim result As Integer
        Dim strConnection As String = ConfigurationManager.AppSettings("ConnectString")
        Dim strSQL As String = "UPDATE ScheduleHistory SET CurrentInstance = 'N' WHERE JobID = " & CStr(jobID) & " AND CurrentInstance = 'Y'"

        Using myConnection As OleDbConnection = New OleDbConnection(strConnection)
            myCommand = New OleDbCommand(strSQL, myConnection)
            myCommand.CommandType = CommandType.Text

            myConnection.Open()
            result = myCommand.ExecuteNonQuery()
        End Using

        Return result

    End Function

    ''' <summary>
    ''' Sets the flag on one run without clearing the job's other runs; call the Integer overload
    ''' first to keep at most one 'Y' per job.
    ''' </summary>
    Public Shared Function UpdateCurrentInstance(ByVal historyID As String) As Integer
        Dim myCommand As OleDbCommand
        Dim result As Integer
        Dim strConnection As String = ConfigurationManager.AppSettings("ConnectString")
        Dim strSQL As String = "UPDATE ScheduleHistory SET CurrentInstance = 'Y' WHERE HistoryID = ?"

        Using myConnection As OleDbConnection = New OleDbConnection(strConnection)
            myCommand = New OleDbCommand(strSQL, myConnection)
            myCommand.CommandType = CommandType.Text
            myCommand.Parameters.AddWithValue("@HistoryID", If(historyID, ""))

            myConnection.Open()
            result = myCommand.ExecuteNonQuery()
        End Using

        Return result
    End Function

    ''' <summary>
    ''' A status equal to "Running" also stamps StartTime with the local time from Now; any other
    ''' status changes only Status. The method returns the number of rows updated, so 0 means that
    ''' no row had that HistoryID.
    ''' </summary>
    Public Shared Function UpdateStatus(ByVal historyID As String, ByVal status As String) As Integer

        Dim result As Integer
        Dim sql As New StringBuilder
        Dim connectString As String = ConfigurationManager.AppSettings("ConnectString")

        If status = "Running" Then
            sql.Append("UPDATE ScheduleHistory SET ")
            sql.Append("Status = ")
            sql.Append(Common.FormatStringForSQL(status))
            sql.Append(", StartTime = ")
            sql.Append(Common.FormatDate(Now, True))
            sql.Append(" WHERE HistoryID = ")
            sql.Append(Common.FormatStringForSQL(historyID))
        Else
            sql.Append("UPDATE ScheduleHistory SET ")
            sql.Append("Status = ")
            sql.Append(Common.FormatStringForSQL(status))
            sql.Append(" WHERE HistoryID = ")
            sql.Append(Common.FormatStringForSQL(historyID))

        End If

        Using myConnection As OleDbConnection = New OleDbConnection(connectString)
            Dim myCommand As OleDbCommand = New OleDbCommand(sql.ToString, myConnection)
            myCommand.CommandType = CommandType.Text

            myConnection.Open()
            result = myCommand.ExecuteNonQuery()
        End Using

        Return result

    End Function


    ''' <summary>
    ''' Writes a run's final outcome onto its existing row and returns the count of affected rows.
    ''' For "Success" it first calls UpdateCurrentInstance(jobID) to reset the job's earlier 'Y'
    ''' rows, then writes 'Y' here. Running the reset afterwards would clear the flag just written.
    ''' Any other status writes 'N'. StartTime is overwritten with the startTime argument, replacing
    ''' the value UpdateStatus stamped.
    ''' </summary>
    Public Shared Function UpdateAfterCompletion(ByVal historyID As String, ByVal jobID As Integer, ByVal fileName As String, ByVal status As String, _
            ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal executionTime As String, _
            ByVal emailedTo As String, ByVal currentInstance As String, ByVal jobMessage As String) As Integer

        If (status = "Success") Then
            UpdateCurrentInstance(jobID)
        End If

        Dim result As Integer
        Dim sql As New StringBuilder
        sql.Append("UPDATE ScheduleHistory SET ")
        sql.Append("FileName = ")
        sql.Append(Common.FormatStringForSQL(fileName))
        sql.Append(", Status = ")
        sql.Append(Common.FormatStringForSQL(status))
        sql.Append(", StartTime = ")
        sql.Append(Common.FormatDate(startTime, True))
        sql.Append(", EndTime = ")
        sql.Append(Common.FormatDate(endTime, True))
        sql.Append(", ExecutionTime = ")
        sql.Append(Common.FormatStringForSQL(executionTime))
        sql.Append(", EmailedTo = ")
        sql.Append(Common.FormatStringForSQL(emailedTo))

        sql.Append(", CurrentInstance = ")
        If status = "Success" Then
            sql.Append("'Y'")
        Else
            sql.Append("'N'")
        End If

        sql.Append(", JobMessage = ")
        sql.Append(Common.FormatStringForSQL(jobMessage))

        ' This is the only ? marker, bound to the single parameter below; every other value is
        ' placed in the SQL text by the Common formatting helpers.
        sql.Append(" WHERE HistoryID = ?")

        ' With trace logging on, the full SQL text is logged before it runs, with the HistoryID
        ' still shown as ?.
        If Common.IsTraceLogOn() = True Then
            Dim traceMessage As New RSLog()
            traceMessage.WriteComment("UpdateAfterCompletion")
            traceMessage.WriteComment("SQL: " + sql.ToString())
            traceMessage.Close()
        End If

        Dim connectString As String = ConfigurationManager.AppSettings("ConnectString")
        Using myConnection As OleDbConnection = New OleDbConnection(connectString)
            Dim myCommand As OleDbCommand = New OleDbCommand(sql.ToString, myConnection)
            myCommand.CommandType = CommandType.Text
            myCommand.Parameters.AddWithValue("@HistoryID", If(historyID, ""))

            myConnection.Open()
            result = myCommand.ExecuteNonQuery()
        End Using

        Return result

    End Function

    ''' <summary>
    ''' Creates a queued row holding only HistoryID, JobID, FileType, Status and ScheduledStartTime.
    ''' Every other column takes the table's default or NULL, and ScheduleHistoryCollection loads
    ''' NULL as an empty string or DateTime.MinValue. Unlike the other writers, it formats its date
    ''' with FormatDate(..., False).
    ''' </summary>
    Public Shared Function InsertJobIntoQueue(ByVal historyID As String, ByVal jobID As Integer, ByVal fileType As String,
            ByVal status As String, ByVal scheduledStartTime As DateTime) As Integer

        Dim result As Integer
        ' Now insert this record for the schedule history
        Dim sql As New StringBuilder
        sql.Append("INSERT INTO ScheduleHistory(HistoryID, JobID, FileType, Status, ScheduledStartTime) VALUES (")
        sql.Append(Common.FormatStringForSQL(historyID))
        sql.Append(", ")
        ' StringBuilder.Append writes the Integer in decimal, for example 42, with no quoting.
        sql.Append(jobID)
        sql.Append(", ")
        sql.Append(Common.FormatStringForSQL(fileType))
        sql.Append(", ")
        sql.Append(Common.FormatStringForSQL(status))
        sql.Append(", ")
        sql.Append(Common.FormatDate(scheduledStartTime, False))
        sql.Append(")")

        Dim connectString As String = ConfigurationManager.AppSettings("ConnectString")
        Using myConnection As OleDbConnection = New OleDbConnection(connectString)
            Dim myCommand As OleDbCommand = New OleDbCommand(sql.ToString, myConnection)
            myCommand.CommandType = CommandType.Text

            myConnection.Open()
            result = myCommand.ExecuteNonQuery()
        End Using

        Return result

    End Function

    ''' <summary>
    ''' Writes a finished run in one INSERT. As in UpdateAfterCompletion, a "Success" status first
    ''' resets the job's existing 'Y' rows and then inserts this run as 'Y'. Resetting after the
    ''' insert would clear the new row as well.
    ''' </summary>
    Public Shared Function InsertScheduleHistory(ByVal historyID As String, ByVal jobID As Integer, ByVal fileName As String, ByVal fileType As String, ByVal status As String, ByVal startTime As DateTime, _
            ByVal endTime As DateTime, ByVal executionTime As String, ByVal emailedTo As String, ByVal currentInstance As String, ByVal jobMessage As String) As Integer

        If status = "Success" Then
            UpdateCurrentInstance(jobID)
        End If

        Dim result As Integer
        ' Now insert this record for the schedule history
        Dim sql As New StringBuilder
        sql.Append("INSERT INTO ScheduleHistory(HistoryID, JobID, FileName, FileType, ")
        sql.Append("Status, StartTime, EndTime, ExecutionTime, EmailedTo, CurrentInstance, JobMessage) VALUES (")
        sql.Append(Common.FormatStringForSQL(historyID))
        sql.Append(", ")
        sql.Append(jobID)
        sql.Append(", ")
        sql.Append(Common.FormatStringForSQL(fileName))
        sql.Append(", ")
        sql.Append(Common.FormatStringForSQL(fileType))
        sql.Append(", ")
        sql.Append(Common.FormatStringForSQL(status))
        sql.Append(", ")
        sql.Append(Common.FormatDate(startTime, True))
        sql.Append(", ")
        sql.Append(Common.FormatDate(endTime, True))
        sql.Append(", ")
        sql.Append(Common.FormatStringForSQL(executionTime))
        sql.Append(", ")
        sql.Append(Common.FormatStringForSQL(emailedTo))
        sql.Append(", ")

        If (status = "Success") Then
            sql.Append("'Y'")
        Else
            sql.Append("'N'")
        End If

        sql.Append(", ")
        sql.Append(Common.FormatStringForSQL(jobMessage))
        sql.Append(")")

        If Common.IsTraceLogOn = True Then
            Dim traceMessage As RSLog = New RSLog()
            traceMessage.WriteComment("Insert Schedule History Record")
            traceMessage.WriteComment("SQL: " & sql.ToString)
            traceMessage.Close()
        End If

        Dim connectString As String = ConfigurationManager.AppSettings("ConnectString")
        Using myConnection As OleDbConnection = New OleDbConnection(connectString)
            Dim myCommand As OleDbCommand = New OleDbCommand(sql.ToString, myConnection)
            myCommand.CommandType = CommandType.Text

            myConnection.Open()
            result = myCommand.ExecuteNonQuery()
        End Using

        Return result

    End Function

    ''' <summary>
    ''' Removes only the database row, leaving any output file and the CurrentInstance flags of the
    ''' job's other runs unchanged; it returns 0 when no row matched.
    ''' </summary>
    Public Shared Function DeleteScheduleHistory(ByVal historyID As String) As Integer

        Dim result As Integer = 0
        Dim connectString As String = ConfigurationManager.AppSettings("ConnectString")
        Dim sqlDelete As String
        sqlDelete = "DELETE FROM ScheduleHistory WHERE HistoryID = ?"

        Using myConnection As OleDbConnection = New OleDbConnection(connectString)
            Dim myCommand As OleDbCommand = New OleDbCommand(sqlDelete, myConnection)
            myCommand.CommandType = CommandType.Text
            myCommand.Parameters.AddWithValue("@HistoryID", If(historyID, ""))

            myConnection.Open()
            result = myCommand.ExecuteNonQuery()
        End Using

        Return result

    End Function

    ''' <summary>
    ''' Deletes the output file, then the row, and passes the current flag on when the deleted run
    ''' held it. The JobID has to be read before the DELETE, since the row is gone afterwards, so
    ''' that lookup runs first on the same open connection. Promotion needs currentInstance exactly
    ''' "Y", a deleted row and a non-NULL JobID. If no successful run with Deleted = 0 remains, the
    ''' UPDATE matches nothing and the job is left with no current instance.
    ''' </summary>
    Public Shared Function DeleteScheduleHistory(ByVal historyID As String, ByVal fileName As String, ByVal currentInstance As String) As Integer

        'Call subroutine to delete the outputted file, if it exists
        DeleteFile(fileName)

        Dim result As Integer = 0
        Dim connectString As String = ConfigurationManager.AppSettings("ConnectString")
        Dim sqlDelete As String
        sqlDelete = "DELETE FROM ScheduleHistory WHERE HistoryID = ?"
        Dim jobIDValue As Object = Nothing

        Using myConnection As OleDbConnection = New OleDbConnection(connectString)
            Dim myCommand As OleDbCommand = New OleDbCommand(sqlDelete, myConnection)
            myCommand.CommandType = CommandType.Text
            myCommand.Parameters.AddWithValue("@HistoryID", If(historyID, ""))

            myConnection.Open()
            If currentInstance = "Y" Then
                Dim jobCommand As OleDbCommand = New OleDbCommand("SELECT JobID FROM ScheduleHistory WHERE HistoryID = ?", myConnection)
                jobCommand.CommandType = CommandType.Text
                jobCommand.Parameters.AddWithValue("@HistoryID", If(historyID, ""))
                jobIDValue = jobCommand.ExecuteScalar()
            End If
            result = myCommand.ExecuteNonQuery()

            ' Example: deleting the current run of job 7, whose remaining successes ended at 09:00
            ' and 10:00, flags the 10:00 run. When EndTimes are equal, the larger HistoryID wins.
            If currentInstance = "Y" AndAlso result > 0 AndAlso jobIDValue IsNot Nothing AndAlso Not IsDBNull(jobIDValue) Then
                ' The newest remaining successful run of the job becomes its current instance.
                Dim promoteCommand As OleDbCommand = New OleDbCommand("UPDATE ScheduleHistory SET CurrentInstance = 'Y' WHERE HistoryID IN (SELECT TOP 1 HistoryID FROM ScheduleHistory WHERE JobID = ? AND Status = 'Success' AND Deleted = 0 ORDER BY EndTime DESC, HistoryID DESC)", myConnection)
                promoteCommand.CommandType = CommandType.Text
                ' Binds the subquery's ? to the JobID object read earlier, keeping its database
                ' type.
                promoteCommand.Parameters.AddWithValue("@JobID", jobIDValue)
                promoteCommand.ExecuteNonQuery()
            End If
        End Using

        Return result

    End Function

    ''' <summary>
    ''' The path is the BasePath app setting followed by \Data\ScheduledOutput\ and the name. For
    ''' example, BasePath C:\App and run1.pdf give C:\App\Data\ScheduledOutput\run1.pdf. A file that
    ''' does not exist is skipped without error.
    ''' </summary>
    Public Shared Sub DeleteFile(ByVal FileName As String)
        Dim deleteFilePath As String
        Dim deleteFileInfo As FileInfo
        deleteFilePath = ConfigurationManager.AppSettings("BasePath") & "\Data\ScheduledOutput\" & FileName
        deleteFileInfo = New FileInfo(deleteFilePath)
        If deleteFileInfo.Exists Then
            deleteFileInfo.Delete()
        End If
    End Sub

End Class
