' Reads and sets database logon details for Crystal Reports. The instance methods each load a
' report file from a path and read its data source connections. They then close and dispose the
' document in a Finally block and force a garbage collection, returning an empty or partial result
' when loading fails. The shared methods work on a report that is already loaded:
' SetDBLoginForSubReports walks the subreports and passes each one's tables to DoDBLogIn.
' DoDBLogIn matches every table against the stored CrystalReport connections and applies the
' server, database, user and password it finds. Trace output goes through Log only while
' Utilities.IsTraceLogOn is true, and errors are written to Log rather than rethrown.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Dorveno.Common
Imports FenreNix

Public Class CrystalReportHelper
    Inherits CRBase

    ''' <summary>
    ''' Builds one DatabaseConnectionHelper for every data source connection attribute named
    ''' QE_DatabaseType, first for the main report and then for each subreport found in its
    ''' sections. The returned ArrayList is never Nothing: a report with no connections gives an
    ''' empty list, and a failure part way through returns the entries gathered before the
    ''' exception.
    ''' </summary>
    Public Function GetReportConnections(ByVal ReportPath As String) As ArrayList
        ' Load the report
        Dim rptDoc As New ReportDocument
        Dim DBConn As DatabaseConnectionHelper
        Dim Conns As ArrayList = New ArrayList

        Try
            If Utilities.IsTraceLogOn Then
                Dim oLog As New Log("", "", "")
                oLog.WriteComment("GetReportConnections: Report Path - " & ReportPath)
                oLog.Close()
            End If

            ' Opening by temporary copy makes the engine work on a copy of the file at ReportPath,
            ' so the file itself is only read.
            rptDoc.Load(ReportPath, OpenReportMethod.OpenReportByTempCopy)

            ' Check the datasource connections in the main report and add to an array
            Dim dsIndex As Integer = 0
            Dim sourceConnections As DataSourceConnections
            sourceConnections = rptDoc.DataSourceConnections

            Dim oAttributes As CrystalDecisions.Shared.NameValuePairs2
            ' dsIndex is shared with the subreport loop below, so numbering runs on across both:
            ' two main report entries take 0 and 1, and the first subreport entry takes 2.
            For i = 0 To sourceConnections.Count - 1
                oAttributes = sourceConnections(i).Attributes.Collection
                For c = 0 To oAttributes.Count - 1
                    Dim oAttribute As CrystalDecisions.Shared.NameValuePair2 = CType(oAttributes(c), CrystalDecisions.Shared.NameValuePair2)
                    ' Only the QE_DatabaseType attribute creates an entry, so a connection without
                    ' it adds nothing to the list, and its other attributes reach only the trace
                    ' log.
                    If oAttribute.Name.ToString = "QE_DatabaseType" Then

                        Dim value = oAttribute.Value
                        DBConn = New DatabaseConnectionHelper
                        DBConn.DatabaseConnectionIndex = dsIndex
                        DBConn.DatabaseConnectionName = "Main Report"
                        DBConn.DatabaseConnectionServerName = sourceConnections(i).ServerName
                        DBConn.DatabaseConnectionDatabaseName = sourceConnections(i).DatabaseName
                        DBConn.DatabaseConnectionUserID = sourceConnections(i).UserID
                        ' Two engine type names are shortened, so "ODBC (RDO)" becomes "ODBC" and
                        ' "Access/Excel (DAO)" becomes "Access/Excel"; any other value is stored
                        ' exactly as the engine reports it.
                        Select Case value.ToString
                            Case "ODBC (RDO)"
                                DBConn.DatabaseConnectionType = "ODBC"
                            Case "Access/Excel (DAO)"
                                DBConn.DatabaseConnectionType = "Access/Excel"
                            Case Else
                                DBConn.DatabaseConnectionType = value.ToString
                        End Select

                        dsIndex += 1
                        Conns.Add(DBConn)
                    End If

                    ' Runs for every attribute, not just the matched one, so with tracing on, a
                    ' connection with ten attributes writes ten pairs of lines.
                    If Utilities.IsTraceLogOn Then
                        Dim oLog As New Log("", "", "")
                        oLog.WriteComment("ServerName: " & sourceConnections(i).ServerName)
                        oLog.WriteComment("DBAttributes: " & oAttribute.Name.ToString & " - " & oAttribute.Value.ToString)
                        oLog.Close()
                    End If
                Next
            Next

            ' Check the datasource connections in the subreports and add to an array
            Dim so As SectionCollection = rptDoc.ReportDefinition.Sections
            ' Only report objects placed directly in the main report's sections are searched for
            ' subreports.
            For Each s As Section In so
                For Each o As ReportObject In s.ReportObjects
                    If o.Kind = ReportObjectKind.SubreportObject Then
                        ' If we find a subreport then add it's connections to the main collection
                        Dim sro As SubreportObject = CType(o, SubreportObject)
                        ' Entries from here on are labelled with the report object's Name rather
                        ' than the SubreportName used to open the subreport.
                        Dim subDoc As ReportDocument = sro.OpenSubreport(sro.SubreportName)
                        sourceConnections = subDoc.DataSourceConnections
                        For i = 0 To sourceConnections.Count - 1
                            oAttributes = sourceConnections(i).Attributes.Collection
                            For c = 0 To oAttributes.Count - 1
                                Dim oAttribute As CrystalDecisions.Shared.NameValuePair2 = CType(oAttributes(c), CrystalDecisions.Shared.NameValuePair2)
                                ' Same matching and type mapping as the main report loop; a change
                                ' to one loop needs the same change in the other to keep entries
                                ' consistent.
                                If oAttribute.Name.ToString = "QE_DatabaseType" Then

                                    Dim value = oAttribute.Value
                                    DBConn = New DatabaseConnectionHelper
                                    DBConn.DatabaseConnectionIndex = dsIndex
                                    DBConn.DatabaseConnectionName = "Subreport: " & sro.Name
                                    DBConn.DatabaseConnectionServerName = sourceConnections(i).ServerName
                                    DBConn.DatabaseConnectionDatabaseName = sourceConnections(i).DatabaseName
                                    DBConn.DatabaseConnectionUserID = sourceConnections(i).UserID
                                    Select Case value.ToString
                                        Case "ODBC (RDO)"
                                            DBConn.DatabaseConnectionType = "ODBC"
                                        Case "Access/Excel (DAO)"
                                            DBConn.DatabaseConnectionType = "Access/Excel"
                                        Case Else
                                            DBConn.DatabaseConnectionType = value.ToString
                                    End Select

                                    dsIndex += 1
                                    Conns.Add(DBConn)
                                End If

                                If Utilities.IsTraceLogOn Then
                                    Dim oLog As New Log("", "", "")
                                    oLog.WriteComment("Subreport: " & sro.Name & "  ServerName: " & sourceConnections(i).ServerName)
                                    oLog.WriteComment("DBAttributes: " & oAttribute.Name.ToString & " - " & oAttribute.Value.ToString)
                                    oLog.Close()
                                End If
                            Next
                        Next
                    End If
                Next
            Next
        Catch ex As Exception
            ' The exception is logged and not rethrown, so the caller receives the list as it
            ' stood when the error occurred.
            Dim ErrLog As New Log("", "", "")
            ErrLog.WriteEntry("GetReportConnections", "OpenReport", ReportPath)
            ErrLog.WriteEntry("GetReportConnections", "Exception", ex.Message)
            ErrLog.WriteEntry("GetReportConnections", "StackTrace", ex.StackTrace)

            Dim szOutput As String = "Dorveno Error:" & ControlChars.NewLine & ControlChars.NewLine & _
                "Message: " & ex.Message & ControlChars.NewLine & ControlChars.NewLine & _
                "Source: " & ex.Source

            ' Walks the InnerException chain outermost first, adding one message and source block
            ' per level until an exception has no inner one.
            Dim InEx As Exception
            InEx = ex.InnerException
            Do Until InEx Is Nothing
                szOutput &= ControlChars.NewLine & ControlChars.NewLine & _
                    "Inner Exception: " & InEx.Message & ControlChars.NewLine & ControlChars.NewLine & _
                    "Source: " & InEx.Source
                InEx = InEx.InnerException
            Loop
            ErrLog.WriteComment(szOutput)

            ErrLog.Close()
        Finally
            ' Runs on every exit path, including after a failed Load, so the document is closed
            ' and disposed whichever way the Try ends.
            If Not rptDoc Is Nothing Then
                rptDoc.Close()
                rptDoc.Dispose()
            End If

            GC.Collect()

            If Utilities.IsTraceLogOn Then
                Dim oLog As New Log("", "", "")
                oLog.WriteComment("GetReportConnections: End of method")
                oLog.Close()
            End If
        End Try

        Return Conns
    End Function

    ''' <summary>
    ''' Loads the report and returns the DatabaseName of the main report's data source connection at
    ''' the zero-based ConnectionIndex. Subreport connections are not reachable here, and an
    ''' out-of-range index or a failed load is logged and yields an empty string.
    ''' </summary>
    Public Function GetDatabaseName(ByVal ReportPath As String, ByVal ConnectionIndex As Integer) As String
        ' Load the report
        Dim rptDoc As New ReportDocument
        Dim strReturn As String = ""

        Try
            If Utilities.IsTraceLogOn Then
                Dim oLog As New Log("", "", "")
                oLog.WriteComment("GetDatabaseName: Report Path - " & ReportPath)
                oLog.Close()
            End If

            rptDoc.Load(ReportPath, OpenReportMethod.OpenReportByTempCopy)
            strReturn = rptDoc.DataSourceConnections(ConnectionIndex).DatabaseName
        Catch ex As Exception
            Dim ErrLog As New Log("", "", "")
            ErrLog.WriteEntry("GetDatabaseName", "OpenReport", ReportPath)
            ErrLog.WriteEntry("GetDatabaseName", "Exception", ex.Message)
            ErrLog.WriteEntry("GetDatabaseName", "StackTrace", ex.StackTrace)
            ErrLog.Close()
        Finally
            If Not rptDoc Is Nothing Then
                rptDoc.Close()
                rptDoc.Dispose()
            End If

            GC.Collect()

            If Utilities.IsTraceLogOn Then
                Dim oLog As New Log("", "", "")
                oLog.WriteComment("GetDatabaseName: End of method")
                oLog.Close()
            End If
        End Try

        Return strReturn
    End Function

    ''' <summary>
    ''' Same steps as GetDatabaseName, but returns the ServerName of that main report connection,
    ''' with an empty string after any error.
    ''' </summary>
    Public Function GetServerName(ByVal ReportPath As String, ByVal ConnectionIndex As Integer) As String
        ' Load the report
        Dim rptDoc As New ReportDocument
        Dim strReturn As String = ""

        Try
            If Utilities.IsTraceLogOn Then
                Dim oLog As New Log("", "", "")
                oLog.WriteComment("GetServerName: Report Path - " & ReportPath)
                oLog.Close()
            End If

            rptDoc.Load(ReportPath, OpenReportMethod.OpenReportByTempCopy)
            strReturn = rptDoc.DataSourceConnections(ConnectionIndex).ServerName
        Catch ex As Exception
            Dim ErrLog As New Log("", "", "")
            ErrLog.WriteEntry("GetServerName", "OpenReport", ReportPath)
            ErrLog.WriteEntry("GetServerName", "Exception", ex.Message)
            ErrLog.WriteEntry("GetServerName", "StackTrace", ex.StackTrace)
            ErrLog.Close()
        Finally
            If Not rptDoc Is Nothing Then
                rptDoc.Close()
                rptDoc.Dispose()
            End If

            GC.Collect()

            If Utilities.IsTraceLogOn Then
                Dim oLog As New Log("", "", "")
                oLog.WriteComment("GetServerName: End of method")
                oLog.Close()
            End If
        End Try

        Return strReturn
    End Function

    ''' <summary>
    ''' Same steps again, returning the connection's UserID, with an empty string after any error.
    ''' </summary>
    Public Function GetUserID(ByVal ReportPath As String, ByVal ConnectionIndex As Integer) As String
        ' Load the report
        Dim rptDoc As New ReportDocument
        Dim strReturn As String = ""

        Try
            If Utilities.IsTraceLogOn Then
                Dim oLog As New Log("", "", "")
                oLog.WriteComment("GetUserID: Report Path - " & ReportPath)
                oLog.Close()
            End If

            rptDoc.Load(ReportPath, OpenReportMethod.OpenReportByTempCopy)
            strReturn = rptDoc.DataSourceConnections(ConnectionIndex).UserID
        Catch ex As Exception
            Dim ErrLog As New Log("", "", "")
            ErrLog.WriteEntry("GetUserID", "OpenReport", ReportPath)
            ErrLog.WriteEntry("GetUserID", "Exception", ex.Message)
            ErrLog.WriteEntry("GetUserID", "StackTrace", ex.StackTrace)
            ErrLog.Close()
        Finally
            If Not rptDoc Is Nothing Then
                rptDoc.Close()
                rptDoc.Dispose()
            End If

            GC.Collect()

            If Utilities.IsTraceLogOn Then
                Dim oLog As New Log("", "", "")
                oLog.WriteComment("GetUserID: End of method")
                oLog.Close()
            End If
        End Try

        Return strReturn
    End Function

    ''' <summary>
    ''' For each table, looks for a stored connection of type CrystalReport in up to three passes,
    ''' strictest first. The first pass matches server name plus user ID, and runs only when the
    ''' document option UseUserIDforDatabaseConnection is "True". The second matches server name
    ''' plus database name, and the third server name alone. Comparisons ignore case, and the first
    ''' match in list order wins. A matched table gets its logon info rewritten and applied; an
    ''' unmatched table is left unchanged.
    ''' </summary>
    Public Shared Function DoDBLogIn(ByRef DatabaseTables As CrystalDecisions.CrystalReports.Engine.Tables, ByVal documentID As Integer, Optional ByVal userLogin As String = "") As Integer
        Dim strExpectedServerName, strExpectedDatabaseName As String
        Dim blnFoundDatabase As Boolean
        Dim dcCurrent As DataConnection
        Dim iResult As Integer = 0

        ' The connection list is fetched once and reused for every table and every pass.
        Dim MyConnections As List(Of DataConnection) = DataConnection.GetDatabaseConnections(0)

        For Each aTable As CrystalDecisions.CrystalReports.Engine.Table In DatabaseTables
            ' Check if we can find a match based on all 3 attributes of the connection
            If Utilities.IsTraceLogOn Then
                Dim oLog As New Log(userLogin, "", "")
                oLog.WriteEntry("ReportDBLogIn.DoDbLogIn", "Log On Server Name", aTable.LogOnInfo.ConnectionInfo.ServerName)
                oLog.WriteEntry("ReportDBLogIn.DoDbLogIn", "Log On Database Name", aTable.LogOnInfo.ConnectionInfo.DatabaseName)
                If Not (aTable.LogOnInfo.ConnectionInfo.UserID Is Nothing) Then
                    oLog.WriteEntry("ReportDBLogIn.DoDbLogIn", "Log On User ID", aTable.LogOnInfo.ConnectionInfo.UserID)
                Else
                    oLog.WriteEntry("ReportDBLogIn.DoDbLogIn", "Log On User ID", "")
                End If
                oLog.WriteEntry("ReportDBLogIn.DoDbLogIn", "Integrated Security", aTable.LogOnInfo.ConnectionInfo.IntegratedSecurity.ToString)
                oLog.WriteEntry("ReportDBLogIn.DoDbLogIn", "Table Name", aTable.LogOnInfo.TableName)
                oLog.Close()
            End If
            ' The server stored in the table's own logon info is the key that all three passes
            ' compare against.
            strExpectedServerName = aTable.LogOnInfo.ConnectionInfo.ServerName
            strExpectedDatabaseName = ""
            blnFoundDatabase = False
            ' Reset for each table. The loops below use this variable as their loop variable, so
            ' after an Exit For it still holds the matched connection that the apply step reads.
            dcCurrent = New DataConnection

            If Utilities.IsTraceLogOn Then
                Dim oLog As New Log(userLogin, "", "")
                oLog.WriteComment("Check 1 " & blnFoundDatabase.ToString)
                oLog.Close()
            End If

            ' Match on the server name and user ID when the report option asks for it
            If BLL.DocumentOption.GetOptionValueByReportIDAndDescription(documentID, "UseUserIDforDatabaseConnection") = "True" Then
                For Each dcCurrent In MyConnections
                    ' A table with no user ID cannot be matched on it, so this pass ends at once
                    ' and the later passes decide.
                    If aTable.LogOnInfo.ConnectionInfo.UserID Is Nothing Then
                        Exit For
                    End If

                    If dcCurrent.ConnectionType = "CrystalReport" AndAlso dcCurrent.ServerName.ToLower = strExpectedServerName.ToLower AndAlso dcCurrent.UserID.ToLower = aTable.LogOnInfo.ConnectionInfo.UserID.ToLower Then
                        blnFoundDatabase = True
                        Exit For
                    End If
                Next
            End If

            If Utilities.IsTraceLogOn Then
                Dim oLog As New Log(userLogin, "", "")
                oLog.WriteComment("Check 2 " & blnFoundDatabase.ToString)
                oLog.Close()
            End If

            ' Have not found the database or default user ID.   However if we have a database name entered in the connection within the report we should try and find that
            ' sometimes this wouldnt be required if the connection points to clientapp and a default database name has been hard-coded in the report.
            If Not blnFoundDatabase AndAlso aTable.LogOnInfo.ConnectionInfo.DatabaseName.Trim.Length > 0 Then
                strExpectedDatabaseName = aTable.LogOnInfo.ConnectionInfo.DatabaseName.Trim
                For Each dcCurrent In MyConnections
                    If dcCurrent.ConnectionType = "CrystalReport" AndAlso dcCurrent.ServerName.ToLower = strExpectedServerName.ToLower AndAlso dcCurrent.DatabaseName.ToLower = strExpectedDatabaseName.ToLower Then
                        blnFoundDatabase = True
                        Exit For
                    End If
                Next
            End If

            If Utilities.IsTraceLogOn Then
                Dim oLog As New Log(userLogin, "", "")
                oLog.WriteComment("Check 3 " & blnFoundDatabase.ToString)
                oLog.Close()
            End If

            ' Have not found the database or user id.  Have a last ditch attempt at just matching the Server Name.   We shouldnt get this far (unless the database has been
            ' overwritten).   But we should check just in case there are rogue DB logins entered in the report that may not be a standard database that links to our DB.
            If Not blnFoundDatabase Then
                For Each dcCurrent In MyConnections
                    If dcCurrent.ConnectionType = "CrystalReport" AndAlso dcCurrent.ServerName.ToLower = strExpectedServerName.ToLower Then
                        blnFoundDatabase = True
                        Exit For
                    End If
                Next
            End If

            If Utilities.IsTraceLogOn Then
                Dim oLog As New Log(userLogin, "", "")
                oLog.WriteComment("Checks Complete " & blnFoundDatabase.ToString)
                oLog.Close()
            End If

            If blnFoundDatabase Then
                If Utilities.IsTraceLogOn Then
                    Dim oLog As New Log(userLogin, "", "")
                    oLog.WriteEntry("ReportDBLogIn.DoDbLogIn", "Connection Server Name: ", dcCurrent.ServerName)
                    oLog.WriteEntry("ReportDBLogIn.DoDbLogIn", "Connection Database Name: ", dcCurrent.DatabaseName)
                    oLog.WriteEntry("ReportDBLogIn.DoDbLogIn", "Connection User ID: ", dcCurrent.UserID)
                    oLog.Close()
                End If

                Dim setLogon As TableLogOnInfo = aTable.LogOnInfo

                ' When UseNewServer is set, the table is pointed at NewServerName and
                ' NewDatabaseName, but each only if not blank, so a blank new database name keeps
                ' the report's own database.
                If (dcCurrent.UseNewServer) Then
                    If (dcCurrent.NewServerName.Trim.Length > 0) Then
                        setLogon.ConnectionInfo.ServerName = dcCurrent.NewServerName
                    End If

                    If (dcCurrent.NewDatabaseName.Trim.Length > 0) Then
                        setLogon.ConnectionInfo.DatabaseName = dcCurrent.NewDatabaseName
                    End If
                End If

                ' we have found one to use, set the user id and password accordingly
                setLogon.ConnectionInfo.UserID = dcCurrent.UserID
                ' Stored passwords go through Crypto.DecryptData only when the EncryptPasswords
                ' setting reads true; otherwise the stored value is used unchanged.
                If Utilities.GetDorvenoConfigBooleanValue("EncryptPasswords", "0") Then
                    setLogon.ConnectionInfo.Password = Crypto.DecryptData(dcCurrent.Password)
                Else
                    setLogon.ConnectionInfo.Password = dcCurrent.Password
                End If

                ' Check if there is a secondary database login for this report and use it

                If documentID > 0 Then
                    ' Only a positive documentID looks up per-document alternate credentials,
                    ' which override those taken from the matched connection.
                    Dim xRptOptions As List(Of BLL.DocumentOption) = DocumentOption.GetOptionByReportID(documentID)

                    Dim sAltDBLogin As String = ""
                    Dim sAltDBPassword As String = ""
                    ' If an option description appears more than once, the last one in the list
                    ' wins.
                    For Each xRptOption As DocumentOption In xRptOptions
                        If xRptOption.OptionDescription = "AlternateDBLogin" Then
                            sAltDBLogin = xRptOption.OptionValue
                        End If
                        If xRptOption.OptionDescription = "AlternateDBPassword" Then
                            sAltDBPassword = xRptOption.OptionValue
                        End If
                    Next
                    ' Login and password override independently. A non-blank AlternateDBLogin with
                    ' a blank AlternateDBPassword keeps the matched connection's password, and
                    ' values made only of spaces are ignored.
                    If sAltDBLogin.Trim.Length > 0 Then
                        setLogon.ConnectionInfo.UserID = sAltDBLogin
                    End If
                    If sAltDBPassword.Trim.Length > 0 Then
                        ' The alternate password follows the same EncryptPasswords rule as the
                        ' stored connection passwords.
                        If Utilities.GetDorvenoConfigBooleanValue("EncryptPasswords", "0") Then
                            setLogon.ConnectionInfo.Password = Crypto.DecryptData(sAltDBPassword)
                        Else
                            setLogon.ConnectionInfo.Password = sAltDBPassword
                        End If
                    End If
                End If

                ' Called only for matched tables and after all overrides, so the table receives
                ' the final server, database, user and password together.
                aTable.ApplyLogOnInfo(setLogon)
            End If
        Next

        Return iResult
    End Function

    ''' <summary>
    ''' Logs each subreport's tables on through DoDBLogIn, passing the same documentID so option
    ''' lookups and alternate credentials follow that document; the userLogin used for tracing is
    ''' left empty. Only subreport tables are handled, so the main report's tables need their own
    ''' DoDBLogIn call, and oReport must already be loaded.
    ''' </summary>
    Public Shared Function SetDBLoginForSubReports(ByVal oReport As ReportDocument, ByVal documentID As Integer) As Integer
        Dim iResult As Integer = 0
        ' Counts subreports from 1 for the trace message only.
        Dim iReportNumber As Integer = 1
        Dim s As Section
        Dim o As ReportObject

        ' The following code handles any Subreports based on the main report

        For Each s In oReport.ReportDefinition.Sections
            For Each o In s.ReportObjects

                If o.Kind = ReportObjectKind.SubreportObject Then
                    ' If we find a subreport then log its tables on to the database

                    Dim sro As SubreportObject = CType(o, SubreportObject)
                    Dim subDoc As ReportDocument = sro.OpenSubreport(sro.SubreportName)

                    If Utilities.IsTraceLogOn Then
                        Dim oLog As New Log("", "", "")
                        oLog.WriteComment("ReportDBLogin.SetDBLoginForSubReports - Check the DB Login for subreport " & iReportNumber.ToString)
                        oLog.Close()
                    End If

                    Dim subTables As CrystalDecisions.CrystalReports.Engine.Tables = subDoc.Database.Tables
                    iResult = DoDBLogIn(subTables, documentID, "")

                    ' A nonzero result stops the walk at this subreport and is returned, leaving
                    ' later subreports untouched.
                    If iResult <> 0 Then
                        Return iResult
                    End If

                    iReportNumber += 1
                End If
            Next
        Next

        Return iResult
    End Function

    ''' <summary>
    ''' Reports whether the report's parameters are dynamic by reading the IsDCP attribute of each
    ''' parameter field. Fields without the attribute are skipped, and a later field overrides an
    ''' earlier one: with A marked True and B marked False, the result is False. If no field has the
    ''' attribute, the result is False.
    ''' </summary>
    Public Shared Function IsParameterDynamic(report As ReportDocument) As Boolean
        Dim isDCP As Boolean = False
        Dim parameterField As ParameterFieldDefinition
        For Each parameterField In report.DataDefinition.ParameterFields
            If parameterField.Attributes.ContainsKey("IsDCP") Then
                ' CBool must be able to convert the attribute value; if it cannot, the exception
                ' goes to the caller, since nothing here catches it.
                isDCP = CBool(parameterField.Attributes("IsDCP"))
            End If
        Next
        Return isDCP
    End Function

End Class
