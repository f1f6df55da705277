' Points each table of a Crystal Reports document at a database login taken from the Connections
' table, so reports and their subreports open without prompting for credentials. DoDBLogIn looks
' up one Connections row per table. It first tries server plus user when a document option asks
' for it, then server plus database, then server alone. It may then redirect the server or
' database, sets the user and password, and lets per-document ReportOptions override them.
' SetDBLoginForSubReports walks every section of a report, opens each subreport and runs DoDBLogIn
' on its tables with the same document ID.
#Region " Imports "
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports FenreNix
Imports System.Data.SqlClient
#End Region


Public Class CrystalReportLogin


#Region " Member Variables "
    ''' <summary>
    ''' Holds the status that DoDBLogIn returns after all tables are processed;
    ''' SetDBLoginForSubReports stops at any nonzero value.
    ''' </summary>
    Private m_ConnectionState As Integer
#End Region
    ''' <summary>
    ''' Tables is a report's table collection, and each table's logon info is adjusted through
    ''' ApplyLogOnInfo. documentID selects the document option that enables the user-based lookup
    ''' and the ReportOptions rows that can override the credentials.
    ''' </summary>
    Public Function DoDBLogIn(ByRef DatabaseTables As Tables, ByVal documentID As Integer) As Integer

        Dim databaseConnectionExists As Boolean = False

        For Each oTable As Table In DatabaseTables

            ' When tracing is on, records the connection details the report carries before any
            ' substitution.
            If IsTraceLogOn() Then
                Dim oRSLog As New RSLog
                oRSLog.WriteEntry("CrystalReportLogin.DoDbLogIn", "Log On Server Name",
                             oTable.LogOnInfo.ConnectionInfo.ServerName)
                oRSLog.WriteEntry("CrystalReportLogin.DoDbLogIn", "Log On Database Name",
                             oTable.LogOnInfo.ConnectionInfo.DatabaseName)
                oRSLog.WriteEntry("CrystalReportLogin.DoDbLogIn", "Table Name",
                             oTable.LogOnInfo.TableName)
                oRSLog.Close()
            End If

            ' All lookup results are reset for every table, so a match for one table never carries
            ' over to the next.
            Dim userID As String = ""
            Dim password As String = ""
            Dim useNewServer As Boolean = False
            Dim newServerName As String = ""
            Dim newDatabaseName As String = ""
            databaseConnectionExists = False

            Dim sServer As String = oTable.LogOnInfo.ConnectionInfo.ServerName
            Dim sDatabase As String = oTable.LogOnInfo.ConnectionInfo.DatabaseName
            ' The option must read exactly "True"; any other value, or a table with no user ID,
            ' skips the server-plus-user lookup.
            If DocumentOption.GetOptionValueByReportIDAndDescription(documentID, "UseUserIDforDatabaseConnection") = "True" Then
                If Not oTable.LogOnInfo.ConnectionInfo.UserID Is Nothing Then
                    ' Quotes in the server and user are doubled by EscapeSqlText before they go
                    ' into the literals, and only the first returned row is read.
                    Dim sSQL As String = "SELECT UserID, Password, UseNewServer, NewServerName, NewDatabaseName FROM Connections WHERE ConnectionType = 'CrystalReport' AND ServerName = '" + EscapeSqlText(sServer) + "' AND UserID = '" + EscapeSqlText(oTable.LogOnInfo.ConnectionInfo.UserID) + "'"
                    Dim dr As IDataReader = GeneralSQL.GetDataReader(sSQL)
                    If dr.Read Then
                        If IsTraceLogOn() Then
                            Dim tlog As RSLog
                            tlog = New RSLog
                            tlog.WriteComment("Database Connection found with Server and UserID")
                            tlog.Close()
                        End If
                        databaseConnectionExists = True
                        userID = dr.Item("UserID").ToString
                        password = dr.Item("Password").ToString
                        ' Null columns keep their defaults, False for the redirect flag and empty
                        ' strings for the new names, which later means no redirection.
                        If Not IsDBNull(dr.Item("UseNewServer")) Then
                            useNewServer = CType(dr.Item("UseNewServer"), Boolean)
                        End If
                        If Not IsDBNull(dr.Item("NewServerName")) Then
                            newServerName = dr.Item("NewServerName").ToString
                        End If
                        If Not IsDBNull(dr.Item("NewDatabaseName")) Then
                            newDatabaseName = dr.Item("NewDatabaseName").ToString
                        End If
                    End If
                    dr.Close()
                End If
            End If

            ' Fallback order: a row matching server and database when DatabaseConnectionExistsInDB
            ' reports one, otherwise any row for the server alone.
            If Not databaseConnectionExists Then
                databaseConnectionExists = DataConnection.DatabaseConnectionExistsInDB("CrystalReport", sServer, sDatabase)
                If databaseConnectionExists Then
                    Dim sSQL As String = "SELECT UserID, Password, UseNewServer, NewServerName, NewDatabaseName FROM Connections WHERE ConnectionType = 'CrystalReport' AND ServerName = '" + EscapeSqlText(sServer) + "' AND DatabaseName = '" + EscapeSqlText(sDatabase) + "'"
                    Dim dr As IDataReader = GeneralSQL.GetDataReader(sSQL)
                    If dr.Read Then
                        If IsTraceLogOn() Then
                            Dim tlog As RSLog
                            tlog = New RSLog
                            tlog.WriteComment("Database Connection found with Server and Database")
                            tlog.Close()
                        End If
                        databaseConnectionExists = True
                        userID = dr.Item("UserID").ToString
                        password = dr.Item("Password").ToString
                        If Not IsDBNull(dr.Item("UseNewServer")) Then
                            useNewServer = CType(dr.Item("UseNewServer"), Boolean)
                        End If
                        If Not IsDBNull(dr.Item("NewServerName")) Then
                            newServerName = dr.Item("NewServerName").ToString
                        End If
                        If Not IsDBNull(dr.Item("NewDatabaseName")) Then
                            newDatabaseName = dr.Item("NewDatabaseName").ToString
                        End If
                    End If
                    dr.Close()
                Else
                    ' With several rows for one server, whichever row the reader returns first
                    ' supplies the credentials.
                    Dim sSQL As String = "SELECT UserID, Password, UseNewServer, NewServerName, NewDatabaseName FROM Connections WHERE ConnectionType = 'CrystalReport' AND ServerName = '" + EscapeSqlText(sServer) + "'"
                    Dim dr As IDataReader = GeneralSQL.GetDataReader(sSQL)
                    If dr.Read Then
                        databaseConnectionExists = True
                        userID = dr.Item("UserID").ToString
                        password = dr.Item("Password").ToString
                        If Not IsDBNull(dr.Item("UseNewServer")) Then
                            useNewServer = CType(dr.Item("UseNewServer"), Boolean)
                        End If
                        If Not IsDBNull(dr.Item("NewServerName")) Then
                            newServerName = dr.Item("NewServerName").ToString
                        End If
                        If Not IsDBNull(dr.Item("NewDatabaseName")) Then
                            newDatabaseName = dr.Item("NewDatabaseName").ToString
                        End If
                    End If
                    dr.Close()
                End If
            End If

            ' When no Connections row matched, the table keeps the login stored in the report.
            If databaseConnectionExists Then
                Dim CRLogOnInfo As TableLogOnInfo
                CRLogOnInfo = oTable.LogOnInfo
                ' Redirection needs the flag and a non-blank name; e.g. flag True, NewServerName
                ' "X" and NewDatabaseName "  " changes only the server.
                If useNewServer Then
                    If newServerName.Trim.Length > 0 Then CRLogOnInfo.ConnectionInfo.ServerName = newServerName
                    If newDatabaseName.Trim.Length > 0 Then CRLogOnInfo.ConnectionInfo.DatabaseName = newDatabaseName
                End If
                CRLogOnInfo.ConnectionInfo.UserID = userID
                ' Stored passwords go through Crypto.DecryptData only when password encryption is
                ' on; otherwise they are used as stored.
                If IsEncryptPasswordsOn() Then
                    CRLogOnInfo.ConnectionInfo.Password = Crypto.DecryptData(password)
                Else
                    CRLogOnInfo.ConnectionInfo.Password = password
                End If
                'Now check to see if the document has a report option to override the information used to connect to the database
                'AlternateDBLogin
                'AlternateDBPassword
                If (documentID > 0) Then
                    Dim dr As IDataReader
                    dr = GeneralSQL.GetDataReader("SELECT * FROM ReportOptions WHERE ReportID = " & documentID)
                    Dim sUser As String = ""
                    Dim sPassword As String = ""
                    While dr.Read()
                        If (dr("OptionDescription").ToString() = "AlternateDBLogin") Then
                            sUser = dr("OptionValue").ToString()
                        End If
                        If (dr("OptionDescription").ToString() = "AlternateDBPassword") Then
                            sPassword = dr("OptionValue").ToString()
                        End If

                    End While
                    dr.Close()
                    If sUser.Trim.Length > 0 Then CRLogOnInfo.ConnectionInfo.UserID = sUser
                    If sPassword.Trim.Length > 0 Then
                        If IsEncryptPasswordsOn() Then
                            CRLogOnInfo.ConnectionInfo.Password = Crypto.DecryptData(sPassword)
                        Else
                            CRLogOnInfo.ConnectionInfo.Password = sPassword
                        End If
                    End If
                End If
                ' Hands the adjusted server, database, user and password to the table through
                ' ApplyLogOnInfo.
                oTable.ApplyLogOnInfo(CRLogOnInfo)
            End If

        Next oTable
        DoDBLogIn = m_ConnectionState
    End Function

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted SQL literal, e.g. ab'c becomes
    ''' ab''c; Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function EscapeSqlText(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function


#Region " Discription of function SetDbLoginForSubReports"
    '
    'When reports with subreports are used, it is important to check the subreport for objects 
    'to log on to.  Otherwise the user will be prompted for log on information for the subreports 
    'located within the main report.
    '
#End Region
    ''' <summary>
    ''' Returns 0 when the report has no subreports or every DoDBLogIn call returns 0. Otherwise it
    ''' returns the first nonzero value and leaves later subreports untouched. The main report's own
    ''' tables are not handled here.
    ''' </summary>
    Public Function SetDBLoginForSubReports(ByVal oReport As ReportDocument, ByVal documentID As Integer) As Integer

        Dim crSectionobjects As ReportObjects
        Dim crSection As Section
        Dim crReportObject As ReportObject
        Dim crSubreportObject As SubreportObject
        Dim crSubreport As ReportDocument
        Dim iRetval As Integer = 0
        ' Counts subreports from 1, only for trace messages.
        Dim i As Integer = 1
        For Each crSection In oReport.ReportDefinition.Sections
            crSectionobjects = crSection.ReportObjects
            For Each crReportObject In crSectionobjects
                ' Only subreport objects are opened; all other report objects are skipped.
                If crReportObject.Kind = ReportObjectKind.SubreportObject Then
                    crSubreportObject = DirectCast(crReportObject, SubreportObject)
                    crSubreport = crSubreportObject.OpenSubreport(crSubreportObject.SubreportName)
                    If IsTraceLogOn() Then
                        Dim tlog As RSLog
                        tlog = New RSLog
                        tlog.WriteComment("CrystalReportLogin.SetDBLoginForSubReports - Check the DB Login for subreport " + i.ToString)
                        tlog.Close()
                    End If
                    iRetval = DoDBLogIn(crSubreport.Database.Tables, documentID)
                    If iRetval <> 0 Then
                        Return iRetval
                    End If
                    i += 1
                End If
            Next
        Next
        Return iRetval

    End Function

End Class
