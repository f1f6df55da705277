' Runs SQL text for the rest of the scheduler, with each call opening its own connection from the
' ConnectString app setting or a supplied string. The reader methods use
' CommandBehavior.CloseConnection, so the connection stays open until the caller closes the
' reader. When Common.IsTraceLogOn is True, each statement is written to RSLog before it runs. In
' every method except DatabaseType, a failure is logged with the SQL, message and stack trace.
' Only the single-argument GetDataReader rethrows; the others return after logging.
Option Strict Off
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Configuration

Public Class SQLHelper

    ''' <summary>
    ''' Returns the rows affected, or 0 when anything throws. The exception is logged and not passed
    ''' on, so callers cannot tell a failure from a statement that changed nothing.
    ''' </summary>
    Public Shared Function ExecuteSQLCommand(ByVal SQL As String) As Integer
        Dim cn As OleDbConnection
        Dim cm As OleDbCommand
        Dim rowsAffected As Integer = 0

        Try
            cn = New OleDbConnection(ConfigurationManager.AppSettings("ConnectString"))

            If Common.IsTraceLogOn() Then
                Dim rsLog As New RSLog
                rsLog.WriteEntry("SqlHelper.ExecuteSQLCommand(SQL)", "SQL", SQL)
                rsLog.Close()
            End If

            cm = New OleDbCommand(SQL, cn)
            cn.Open()
            rowsAffected = cm.ExecuteNonQuery
            cn.Close()
            cn.Dispose()

        Catch ex As Exception
            Dim rsLog As New RSLog
            rsLog.WriteEntry("SqlHelper.ExecuteSQLCommand(SQL)", "SQL", SQL)
            rsLog.WriteEntry("SqlHelper.ExecuteSQLCommand(SQL)", "Exception", ex.Message)
            rsLog.WriteEntry("SqlHelper.ExecuteSQLCommand(SQL)", "StackTrace", ex.StackTrace)
            rsLog.Close()
            ' cn is still Nothing if the constructor itself threw, for example on a malformed
            ' connection string, so it is checked before Dispose.
            If cn IsNot Nothing Then cn.Dispose()
        End Try

        Return rowsAffected
    End Function

    ''' <summary>
    ''' The connection must outlive this method, so it is not disposed on success. CloseConnection
    ''' ties it to the returned reader, and a caller that never closes the reader keeps the
    ''' connection open.
    ''' </summary>
    Public Shared Function GetDataReader(ByVal SQL As String) As OleDbDataReader
        Dim cn As OleDbConnection
        Dim cm As OleDbCommand

        Try
            cn = New OleDbConnection(ConfigurationManager.AppSettings("ConnectString"))
            cn.Open()
            cm = New OleDbCommand(SQL, cn)

            If Common.IsTraceLogOn() Then
                Dim rsLog As New RSLog
                rsLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "SQL", SQL)
                rsLog.Close()
            End If

            Return cm.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            Dim rsLog As New RSLog
            rsLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "SQL", SQL)
            rsLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "Exception", ex.Message)
            rsLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "StackTrace", ex.StackTrace)
            rsLog.Close()
            If cn IsNot Nothing Then cn.Dispose()
            ' Rethrown after logging, so callers such as ScheduleJobCollection see the failure
            ' instead of receiving a Nothing reader.
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Works like the overload above but uses the given connection string. Its Catch does not
    ''' rethrow, so on failure the function ends without a Return and the caller receives Nothing.
    ''' </summary>
    Public Shared Function GetDataReader(ByVal ConnectString As String, ByVal SQL As String) As OleDbDataReader
        Dim cn As OleDbConnection
        Dim cm As OleDbCommand

        Try
            cn = New OleDbConnection(ConnectString)
            cn.Open()
            cm = New OleDbCommand(SQL, cn)

            If Common.IsTraceLogOn() Then
                Dim rsLog As New RSLog
                rsLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "SQL", SQL)
                rsLog.Close()
            End If

            Return cm.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            Dim rsLog As New RSLog
            rsLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "SQL", SQL)
            rsLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "Exception", ex.Message)
            rsLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "StackTrace", ex.StackTrace)
            rsLog.Close()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Opens a real connection only to read its Provider name, which is matched exactly.
    ''' "SQLOLEDB.1" gives "SQLServer", "Microsoft.Jet.OLEDB.4.0" gives "Access", and any other
    ''' string, including a different version suffix, gives "Unknown". A failure to open propagates
    ''' to the caller.
    ''' </summary>
    Public Shared Function DatabaseType() As String
        Dim cnToExamine As OleDbConnection
        Dim dbType As String

        cnToExamine = New OleDbConnection(ConfigurationManager.AppSettings("ConnectString"))
        dbType = ""

        cnToExamine.Open()

        Select Case cnToExamine.Provider
            Case "SQLOLEDB", "SQLOLEDB.1", "SQLNCLI10", "SQLNCLI11"
                dbType = "SQLServer"
            Case "Microsoft.Jet.OLEDB.4.0"
                dbType = "Access"
            Case Else
                dbType = "Unknown"
        End Select

        cnToExamine.Close()
        cnToExamine.Dispose()

        Return dbType
    End Function

    ''' <summary>
    ''' ODBC counterpart of the connection-string GetDataReader. It follows the same open, trace and
    ''' CloseConnection pattern and has the same non-rethrowing Catch.
    ''' </summary>
    Public Shared Function GetDataReaderODBC(ByVal ConnectString As String, ByVal SQL As String) As OdbcDataReader
        Dim cn As OdbcConnection
        Dim cm As OdbcCommand

        Try
            cn = New OdbcConnection(ConnectString)
            cn.Open()
            cm = New OdbcCommand(SQL, cn)

            If Common.IsTraceLogOn() Then
                Dim rsLog As New RSLog
                rsLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "SQL", SQL)
                rsLog.Close()
            End If

            Return cm.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            Dim rsLog As New RSLog
            rsLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "SQL", SQL)
            rsLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "Exception", ex.Message)
            rsLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "StackTrace", ex.StackTrace)
            rsLog.Close()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    Public Shared Function GetDataset(ByVal SQL As String) As DataSet
        Dim cn As OleDbConnection
        Dim cm As OleDbCommand
        Dim da As OleDbDataAdapter
        ' Created before the Try so it is returned even on failure, either empty or holding
        ' whatever Fill loaded before the exception.
        Dim ds As New DataSet

        Try
            cn = New OleDbConnection(ConfigurationManager.AppSettings("ConnectString"))
            cn.Open()
            cm = New OleDbCommand(SQL, cn)

            If Common.IsTraceLogOn() Then
                Dim rsLog As New RSLog
                rsLog.WriteEntry("SqlHelper.GetDataset(SQL)", "SQL", SQL)
                rsLog.Close()
            End If

            da = New OleDbDataAdapter(cm)
            ' Fill adds one table per result set. Because the connection is already open, Fill
            ' leaves it open, and the explicit Close below is what releases it.
            da.Fill(ds)

            cn.Close()
            cn.Dispose()
        Catch ex As Exception
            Dim rsLog As New RSLog
            rsLog.WriteEntry("SqlHelper.GetDataset(SQL)", "SQL", SQL)
            rsLog.WriteEntry("SqlHelper.GetDataset(SQL)", "Exception", ex.Message)
            rsLog.WriteEntry("SqlHelper.GetDataset(SQL)", "StackTrace", ex.StackTrace)
            rsLog.Close()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

        Return ds
    End Function

End Class
