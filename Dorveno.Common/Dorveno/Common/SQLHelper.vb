' Runs SQL text against the database named by the "ConnectString" app setting, using a new OLE DB
' connection per call. One method opens a connection only to map its provider to a database label.
' The other two log the SQL first when trace logging is on. On failure they log the SQL, message
' and stack trace. ExecuteSQLCommand then swallows the error, while GetDataReader rethrows it.
#Region " Imports "

Imports System.Data.OleDb
Imports System.Configuration
Imports Dorveno.Common

#End Region

Namespace Dorveno.Common

Public Class SQLHelper : Inherits RSBase

    ''' <summary>
    ''' There is no Try block here, so a failure to open the connection goes straight to the caller.
    ''' </summary>
    Public Shared Function DatabaseType() As String
        ' use OLEDB connection to get database type
        Dim cn As OleDbConnection = New OleDbConnection(ConfigurationManager.AppSettings("ConnectString"))

        Dim lconnDB As String = ""
        cn.Open()
        ' For example, a provider of "SQLOLEDB.1" yields "SQLServer", and any unlisted provider
        ' yields "Unknown".
        Select Case cn.Provider
            Case "SQLOLEDB", "SQLOLEDB.1"
                lconnDB = "SQLServer"
            Case "Microsoft.Jet.OLEDB.4.0"
                lconnDB = "Access"
            Case Else
                lconnDB = "Unknown"
        End Select
        cn.Close()
        cn.Dispose()
        Return lconnDB
    End Function

    ''' <summary>
    ''' Errors are logged and not rethrown, so the caller gets RecordsAffected as it stood at the
    ''' failure, which is 0 if execution never completed.
    ''' </summary>
    Public Shared Function ExecuteSQLCommand(ByVal SQL As String) As Integer
        ' return number of affected records
        Dim RecordsAffected As Integer = 0
        Dim cn As OleDbConnection = Nothing
        Try
            ' open connection
            cn = New OleDbConnection(ConfigurationManager.AppSettings("ConnectString"))
            ' prepare comand
            If Utilities.IsTraceLogOn() Then
                Dim TraceLog As New Log("", "")
                TraceLog.WriteEntry("SqlHelper.ExecuteSQLCommand(SQL)", "SQL", SQL)
                TraceLog.Close()
            End If

            Dim cmd As OleDbCommand = New OleDbCommand(SQL, cn)
            ' execute command
            cn.Open()
            ' ExecuteNonQuery returns -1 for statements that change no rows, such as DDL.
            RecordsAffected = cmd.ExecuteNonQuery()
            cn.Close()
            cn.Dispose()
        Catch eX As Exception
            If cn IsNot Nothing Then cn.Dispose()
            Dim DBLog As New Log("", "")
            DBLog.WriteEntry("SqlHelper.ExecuteSQLCommand(SQL)", "SQL", SQL)
            DBLog.WriteEntry("SqlHelper.ExecuteSQLCommand(SQL)", "Exception", eX.Message)
            DBLog.WriteEntry("SqlHelper.ExecuteSQLCommand(SQL)", "StackTrace", eX.StackTrace)
            DBLog.Close()

        End Try
        Return RecordsAffected
    End Function

    ''' <summary>
    ''' The caller owns the returned reader and must close it to release the connection.
    ''' </summary>
    Public Shared Function GetDataReader(ByVal SQL As String) As OleDbDataReader
        Dim dr As OleDbDataReader
        Dim cn As OleDbConnection = Nothing
        Try
            ' get DB connection string
            cn = New OleDbConnection(ConfigurationManager.AppSettings("ConnectString"))
            cn.Open()
            ' prepare comand
            Dim cmd As OleDbCommand = New OleDbCommand(SQL, cn)
            If Utilities.IsTraceLogOn() Then
                Dim TraceLog As New Log("", "")
                TraceLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "SQL", SQL)
                TraceLog.Close()
            End If

            ' execute command
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            ' return reader
            Return dr
        Catch eX As Exception
            ' The connection is disposed only on failure, because on success it belongs to the
            ' reader.
            If cn IsNot Nothing Then cn.Dispose()
            Dim DBLog As New Log("", "")
            DBLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "SQL", SQL)
            DBLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "Exception", eX.Message)
            DBLog.WriteEntry("SqlHelper.GetDataReader(SQL)", "StackTrace", eX.StackTrace)
            DBLog.Close()

            ' Unlike ExecuteSQLCommand, this rethrows, so callers must handle database errors
            ' themselves.
            Throw eX

        End Try
    End Function


End Class
End Namespace
