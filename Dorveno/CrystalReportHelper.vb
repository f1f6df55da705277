Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Public Class CrystalReportHelper : Inherits RSComponentBase

    ''' <summary>
    ''' Loads the report file and returns one DatabaseConnectionHelper for each data source
    ''' connection whose attributes include a QE_DatabaseType entry, in the report's connection
    ''' order. A connection without that attribute adds nothing. On any exception the error is
    ''' logged and not rethrown, so the caller gets the list as far as it was built, possibly empty.
    ''' </summary>
    Public Function GetReportConnections(ByVal Report As Report) As ArrayList
        Dim reportDoc As ReportDocument = New CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim reportConnections As ArrayList = New ArrayList
        Dim i As Integer
        Dim j As Integer
        Dim props As NameValuePairs2
        Dim dsc As DataSourceConnections
        Dim databaseTypeValue As Object
        Dim connection As DatabaseConnectionHelper

        Try
            If TraceLog Then
                Dim evsatoLog As New EVSATOLog
                evsatoLog.WriteComment("GetReportConnections: Report Path - " & Report.FilePath)
                evsatoLog.Close()
            End If

            ' OpenReportByTempCopy makes the engine work on a temporary copy of the file, and the
            ' Close and Dispose in Finally release it.
            reportDoc.Load(Report.FilePath, OpenReportMethod.OpenReportByTempCopy)
            dsc = reportDoc.DataSourceConnections

            ' j counts only connections that produced a helper. So DatabaseConnectionIndex equals
            ' the DataSourceConnections index that GetDatabaseName and GetServerName take only
            ' when every earlier connection had a QE_DatabaseType attribute.
            j = 0

            For i = 0 To dsc.Count - 1
                props = dsc.Item(i).Attributes.Collection
                For propIndex As Integer = 0 To props.Count - 1
                    If props.Item(propIndex).Name.ToString = "QE_DatabaseType" Then
                        databaseTypeValue = props.Item(propIndex).Value
                        connection = New DatabaseConnectionHelper
                        connection.DatabaseConnectionIndex = j
                        connection.DatabaseConnectionName = dsc.Item(i).ServerName
                        ' The attribute value is the engine's database-type label. Two known
                        ' labels are shortened and any other passes through unchanged. For
                        ' example, "ODBC (RDO)" becomes "ODBC" and "Access/Excel (DAO)" becomes
                        ' "Access/Excel".
                        Select Case databaseTypeValue.ToString
                            Case "ODBC (RDO)"
                                connection.DatabaseConnectionType = "ODBC"
                            Case "Access/Excel (DAO)"
                                connection.DatabaseConnectionType = "Access/Excel"
                            Case Else
                                connection.DatabaseConnectionType = databaseTypeValue.ToString
                        End Select
                        j = j + 1
                        reportConnections.Add((connection))
                    End If
                Next
            Next
        Catch Ex As Exception
            Dim evsatoLog As New EVSATOLog
            evsatoLog.WriteEntry("GetReportConnections", "OpenReport", Report.FilePath)
            evsatoLog.WriteEntry("GetReportConnections", "Exception", Ex.Message)
            evsatoLog.WriteEntry("GetReportConnections", "StackTrace", Ex.StackTrace)
            ' The text starts with the exception's message and source, then follows each
            ' InnerException in turn until the chain ends, so the whole cause chain lands in one
            ' log comment.
            Dim msg As String = "Dorveno Error:" & vbCrLf & vbCrLf & "Message: " & Ex.Message & vbCrLf & vbCrLf & _
                                "Source: " & Ex.Source
            Dim innerEx As Exception

            innerEx = Ex.InnerException
            Do Until innerEx Is Nothing
                msg = msg & vbCrLf & vbCrLf & "Inner Exception: " & innerEx.Message & _
                      vbCrLf & vbCrLf & "Source: " & innerEx.Source
                innerEx = innerEx.InnerException
            Loop
            evsatoLog.WriteComment(msg)
            evsatoLog.Close()
        Finally
            ' Finally runs on success and on failure, so the loaded document is closed and
            ' disposed even when Load or the attribute loop throws.
            If Not reportDoc Is Nothing Then
                reportDoc.Close()
                reportDoc.Dispose()
            End If
            ' A full garbage collection runs after every call, whether or not the load succeeded.
            GC.Collect()

            If TraceLog Then
                Dim evsatoLog As New EVSATOLog
                evsatoLog.WriteComment("GetReportConnections: End of method")
                evsatoLog.Close()
            End If
        End Try

        ' The Return sits after the Try block, so it also runs after the Catch and returns the
        ' partial list there.
        Return reportConnections
    End Function

    ''' <summary>
    ''' Reloads the report from file on each call and reads DatabaseName from the connection at
    ''' ConnectionIndex in DataSourceConnections. When loading fails or the index is out of range,
    ''' the exception is logged and the initial "" is returned.
    ''' </summary>
    Public Function GetDatabaseName(ByVal Report As Report, ByVal ConnectionIndex As Integer) As String
        Dim reportDoc As ReportDocument = New CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim reportDatabaseName As String = ""
        Dim dsc As DataSourceConnections

        Try
            If TraceLog Then
                Dim evsatoLog As New EVSATOLog
                evsatoLog.WriteComment("GetDatabaseName: Report Path - " & Report.FilePath)
                evsatoLog.Close()
            End If

            reportDoc.Load(Report.FilePath, OpenReportMethod.OpenReportByTempCopy)
            dsc = reportDoc.DataSourceConnections
            reportDatabaseName = dsc.Item(ConnectionIndex).DatabaseName
        Catch Ex As Exception
            Dim evsatoLog As New EVSATOLog
            evsatoLog.WriteEntry("GetDatabaseName", "OpenReport", Report.FilePath)
            evsatoLog.WriteEntry("GetDatabaseName", "Exception", Ex.Message)
            evsatoLog.WriteEntry("GetDatabaseName", "StackTrace", Ex.StackTrace)
            evsatoLog.Close()
        Finally
            If Not reportDoc Is Nothing Then
                reportDoc.Close()
                reportDoc.Dispose()
            End If
            GC.Collect()

            If TraceLog Then
                Dim evsatoLog As New EVSATOLog
                evsatoLog.WriteComment("GetDatabaseName: End of method")
                evsatoLog.Close()
            End If
        End Try

        Return reportDatabaseName
    End Function

    ''' <summary>
    ''' Follows the same load, read and dispose steps as GetDatabaseName but reads ServerName, which
    ''' GetReportConnections also stores as DatabaseConnectionName. Asking for both names of one
    ''' connection loads the file twice.
    ''' </summary>
    Public Function GetServerName(ByVal Report As Report, ByVal ConnectionIndex As Integer) As String
        Dim reportDoc As ReportDocument = New CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim reportServerName As String = ""
        Dim dsc As DataSourceConnections

        Try
            If TraceLog Then
                Dim evsatoLog As New EVSATOLog
                evsatoLog.WriteComment("GetServerName: Report Path - " & Report.FilePath)
                evsatoLog.Close()
            End If

            reportDoc.Load(Report.FilePath, OpenReportMethod.OpenReportByTempCopy)
            dsc = reportDoc.DataSourceConnections
            reportServerName = dsc.Item(ConnectionIndex).ServerName
        Catch Ex As Exception
            Dim evsatoLog As New EVSATOLog
            evsatoLog.WriteEntry("GetServerName", "OpenReport", Report.FilePath)
            evsatoLog.WriteEntry("GetServerName", "Exception", Ex.Message)
            evsatoLog.WriteEntry("GetServerName", "StackTrace", Ex.StackTrace)
            evsatoLog.Close()
        Finally
            If Not reportDoc Is Nothing Then
                reportDoc.Close()
                reportDoc.Dispose()
            End If
            GC.Collect()

            If TraceLog Then
                Dim evsatoLog As New EVSATOLog
                evsatoLog.WriteComment("GetServerName: End of method")
                evsatoLog.Close()
            End If
        End Try

        Return reportServerName
    End Function

End Class
