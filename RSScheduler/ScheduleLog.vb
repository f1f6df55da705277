' Reads and writes the ScheduleLog table to record job runs and to detect entries already logged.
' The two check methods each run a parameterized SELECT on their own connection and report only
' whether any row matched. The insert builds its SQL text and passes it to
' SQLHelper.ExecuteSQLCommand.
Imports System.Data.OleDb
Imports System.Configuration

Public Class ScheduleLog
    Public Shared Function CheckForDuplicateScheduleLog(ByVal jobID As String, ByVal status As String) As Boolean

        Dim cm As OleDbCommand
        Dim dr As OleDbDataReader
        Dim rowsFound As Boolean = False

        ' OleDb binds ? placeholders by position, not by name, so the AddWithValue calls below
        ' must stay in JobID-then-Status order.
        Dim SQL As String = "SELECT * FROM ScheduleLog WHERE JobID = ?" & _
        " AND Status = ?"

        Using cn As New OleDbConnection(ConfigurationManager.AppSettings("ConnectString"))

            cm = New OleDbCommand(SQL, cn)
            cm.CommandType = CommandType.Text
            ' A Nothing argument is sent as an empty string, so it matches only rows whose stored
            ' value is empty.
            cm.Parameters.AddWithValue("@JobID", If(jobID, String.Empty))
            cm.Parameters.AddWithValue("@Status", If(status, String.Empty))

            cn.Open()
            dr = cm.ExecuteReader(CommandBehavior.Default)

            ' HasRows only tests whether a row exists, so one matching row or many gives the same
            ' True.
            rowsFound = dr.HasRows
            dr.Close()
        End Using
        Return rowsFound

    End Function

    ' Check the history id so that a report cannot be queued twice
    Public Shared Function CheckForQueuedOnDemandJob(ByVal historyID As String) As Boolean

        Dim cm As OleDbCommand
        Dim dr As OleDbDataReader
        Dim rowsFound As Boolean = False

        Dim SQL As String = "SELECT * FROM ScheduleLog WHERE HistoryID = ?" & _
        " AND Status = 'Queued On Demand'"


        Using cn As New OleDbConnection(ConfigurationManager.AppSettings("ConnectString"))

            cm = New OleDbCommand(SQL, cn)
            cm.CommandType = CommandType.Text
            cm.Parameters.AddWithValue("@HistoryID", If(historyID, String.Empty))

            cn.Open()
            dr = cm.ExecuteReader(CommandBehavior.Default)

            rowsFound = dr.HasRows
            dr.Close()
        End Using
        Return rowsFound

    End Function

    Public Shared Function InsertJobIntoScheduleLog(ByVal jobID As Integer, _
                                                                            ByVal historyID As String, _
                                                                            ByVal status As String, _
                                                                            ByVal notes As String) As Integer

        ' ModifiedDate is the local time at the moment of the call. The result is
        ' ExecuteSQLCommand's row count, which is 0 when the insert fails because that helper logs
        ' the exception instead of throwing.
        Dim SQL As String = "INSERT INTO ScheduleLog(JobID, HistoryID, Status, Notes, ModifiedDate) " & _
            "VALUES (" & jobID & ", " & Common.FormatStringForSQL(historyID) & ", " & Common.FormatStringForSQL(status) & ", " & _
                    Common.FormatStringForSQL(notes) & ", " & Common.FormatDate(Date.Now(), True) & ")"

        Return SQLHelper.ExecuteSQLCommand(SQL)
    End Function
End Class
