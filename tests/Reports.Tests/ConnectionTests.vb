Imports CrystalDecisions.CrystalReports.Engine
Imports Dorveno.CR
Imports FenreNix

Public Class ConnectionTests

    <Fact>
    Public Sub ConnectionsOfMainReportAndSubreportAreListedInOrder()
        ' The XML describes two main-report tables and one subreport table, so three connections
        ' are expected.
        Dim file As String = Rpt.Write("connections", "<report>" &
            "<table name=""Orders"" server=""SRV1"" database=""Sales"" user=""report""/>" &
            "<table name=""Stock"" server=""SRV2"" database=""Depot"" user=""stock"" type=""OLE DB (ADO)""/>" &
            "<subreport name=""Details""><table name=""Notes"" server=""Files"" database=""notes.mdb"" type=""Access/Excel (DAO)""/></subreport></report>")

        Dim found As New List(Of String)
        ' Connections are numbered across the main report first and then its subreports, giving
        ' indexes 0, 1 and 2.
        For Each c As DatabaseConnectionHelper In New CrystalReportHelper().GetReportConnections(file)
            found.Add(String.Join("|", c.DatabaseConnectionIndex, c.DatabaseConnectionName, c.DatabaseConnectionServerName,
                                  c.DatabaseConnectionDatabaseName, c.DatabaseConnectionUserID, c.DatabaseConnectionType))
        Next

        ' A table with no type reports ODBC, the subreport is listed as "Subreport1" instead of
        ' its XML name, the DAO type is shortened to "Access/Excel", and a missing user gives an
        ' empty field.
        Assert.Equal(New String() {"0|Main Report|SRV1|Sales|report|ODBC", "1|Main Report|SRV2|Depot|stock|OLE DB (ADO)",
                                   "2|Subreport: Subreport1|Files|notes.mdb||Access/Excel"}, found)
    End Sub

    <Fact>
    Public Sub AReportThatCannotBeLoadedGivesAnEmptyList()
        ' A file that cannot be loaded gives an empty list rather than an exception.
        Assert.Empty(New CrystalReportHelper().GetReportConnections(IO.Path.Combine(Rpt.Folder, "missing.rpt")))
    End Sub

    <Fact>
    Public Sub SavedConnectionLogsOnTheTablesOfReportAndSubreport()
        ' The saved connection's server is written in upper case while the subreport's table uses
        ' lower case, so the match has to ignore case for the subreport to log on.
        DataConnection.InsertDatabaseConnection("LOGONSRV", "Sales", "report", "secret", "SQLServer", "CrystalReport", "", False, "", "")
        Dim doc As ReportDocument = Rpt.Open("logon1", "<report>" & Rpt.OrdersTable("server=""LOGONSRV"" database=""Sales"" user=""report"" password=""secret""", "North:1") &
            "<subreport name=""Details""><table name=""Notes"" server=""logonsrv"" database=""Sales"" user=""report"" password=""secret""/></subreport></report>")

        CrystalReportHelper.DoDBLogIn(doc.Database.Tables, 0, "")
        CrystalReportHelper.SetDBLoginForSubReports(doc, 0)

        ' A single exported row shows that both the main report and the subreport logged on.
        Assert.Single(Rpt.CsvRows(doc))
    End Sub

    <Fact>
    Public Sub NewServerAndTheReportsAlternatePasswordReplaceTheMatchedLogon()
        Const documentID As Integer = 7001
        ' The saved connection carries True and "NEWSRV", and the document has an
        ' AlternateDBPassword option that matches the report's password.
        DataConnection.InsertDatabaseConnection("REDIRSRV", "Sales", "conn_user", "conn_pw", "SQLServer", "CrystalReport", "", True, "NEWSRV", "")
        DocumentOption.InsertDocumentOption(documentID, "AlternateDBPassword", "alt_pw")
        Dim doc As ReportDocument = Rpt.Open("logon2", "<report>" & Rpt.OrdersTable("server=""REDIRSRV"" database=""Sales"" user=""report"" password=""alt_pw""") & "</report>")

        CrystalReportHelper.DoDBLogIn(doc.Database.Tables, documentID, "")

        Dim info As CrystalDecisions.Shared.ConnectionInfo = doc.Database.Tables(0).LogOnInfo.ConnectionInfo
        ' The table must now point to NEWSRV with the connection's user, keep the Sales database,
        ' and still read records.
        Assert.Equal(New String() {"NEWSRV", "Sales", "conn_user"}, New String() {info.ServerName, info.DatabaseName, info.UserID})
        doc.ReadRecords()
    End Sub

    <Fact>
    Public Sub ConnectionsOfOtherTypesAreNotUsed()
        ' This connection is saved with type "Standard", not "CrystalReport", so DoDBLogIn must
        ' leave the table's password unset.
        DataConnection.InsertDatabaseConnection("TYPESRV", "Sales", "report", "secret", "SQLServer", "Standard", "", False, "", "")
        Dim doc As ReportDocument = Rpt.Open("logon3", "<report>" & Rpt.OrdersTable("server=""TYPESRV"" database=""Sales"" user=""report"" password=""secret""") & "</report>")

        CrystalReportHelper.DoDBLogIn(doc.Database.Tables, 0, "")

        Assert.Null(doc.Database.Tables(0).LogOnInfo.ConnectionInfo.Password)
    End Sub

    <Fact>
    Public Sub AccentedConnectionPasswordDecryptsToItself()
        ' Non-ASCII characters must survive the encrypt and decrypt round trip unchanged.
        Dim encrypted As String = Dorveno.Crypto.EncryptData("Zoë Müller")
        Assert.Equal("Zoë Müller", Dorveno.Crypto.DecryptData(encrypted))
    End Sub

End Class
