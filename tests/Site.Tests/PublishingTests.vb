Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports FenreNix

''' <summary>
''' Publishing a document (EditPublishedReport), adding a folder (EditFolders) and moving a document
''' (MoveDocument), each posted as a browser posts the page's form.
''' </summary>
Public Class PublishingTests

    ''' <summary>
    ''' Every file check below builds its path as BasePath, then "ReportFolders", then the folder's
    ''' display name, then the file name. The tests therefore rely on the site storing each folder's
    ''' contents under a directory named exactly as the folder.
    ''' </summary>
    Private Shared ReadOnly BasePath As String = ConfigurationManager.AppSettings("BasePath")

    ' A report in the Crystal stand-in's .rpt format (stubs/CrystalDecisions/RptLoader.cs).
    Private Shared ReadOnly Rpt As Byte() = Text.Encoding.UTF8.GetBytes(
        "<report title=""Orders""><parameter name=""Region"" type=""string"" />" &
        "<table name=""Orders"" server=""SRV1"" database=""Sales""><field name=""Region"" /></table></report>")

    ''' <summary>
    ''' The name gets the first 8 hex digits of a new GUID ("N" format has no dashes), for example
    ''' "Sales 3f2a9c1b". Folders made by repeated or parallel runs therefore never share a name,
    ''' and NodePath finds only this test's node.
    ''' </summary>
    Private Shared Function NewName(ByVal prefix As String) As String
        Return prefix & " " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>Adds a folder under the root through EditFolders; returns its ID from the redirect (Home.aspx?nodeValue=F id).</summary>
    Private Shared Function AddFolder(ByVal client As SiteClient, ByVal name As String) As Integer
        ' The add page is loaded first so that the post that follows is made from this page, as a
        ' browser would make it.
        client.Get("/EditFolders.aspx?Mode=A")
        ' The tree check box posts "0" to pick the root as the new folder's parent.
        client.Post(New Dictionary(Of String, String) From {{"txtFolderName", name}, {"RadTreeFolders$chk", "0"}, {"btnSave", "Save"}})
        ' After a save, the URL ends like "Home.aspx?nodeValue=F42", which yields 42. If the save
        ' did not redirect, the group is empty, CInt throws, and the calling test stops here.
        Return CInt(Regex.Match(client.Url, "nodeValue=F(\d+)").Groups(1).Value)
    End Function

    ''' <summary>The position of the tree node showing text, as its check box posts it ("" when not shown).</summary>
    Private Shared Function NodePath(ByVal html As String, ByVal text As String) As String
        ' The pattern matches a node whose click handler argument (digits and underscores, such as
        ' "0_3") is followed by an HTML-encoded apostrophe, the rest of the tag and then the node
        ' text. The text is HTML-encoded first, the way the page renders it, and then
        ' regex-escaped, so a name holding "&" or "." still matches literally.
        Return Regex.Match(html, "click:([0-9_]+)&#39;\)""[^>]*>" & Regex.Escape(WebUtility.HtmlEncode(text)) & "<").Groups(1).Value
    End Function

    ''' <summary>Uploads the report as a Crystal Report with the title into the folder.</summary>
    Private Shared Sub Publish(ByVal client As SiteClient, ByVal folderID As Integer, ByVal folder As String, ByVal title As String)
        ' The folderNode argument opens the add page with that folder in its tree. The tree check
        ' box value posted below is read from this same page, so this Get must come before the
        ' post.
        client.Get("/EditPublishedReport.aspx?Mode=A&folderNode=F" & folderID)
        ' The upload goes under the field "txtUploadedReport" with file name "orders.rpt". That
        ' file name is what the tests later look for in the folder's directory.
        client.PostFile(New Dictionary(Of String, String) From {
            {"txtTitle", title}, {"txtDescription", "Orders by region"}, {"txtAuthorContact", "admin@localhost"},
            {"DefaultViewer", "optViewerCR"}, {"chkActive", "on"}, {"RadTreeFolders$chk", NodePath(client.Html, folder)},
            {"btnSave", "Save"}}, "txtUploadedReport", "orders.rpt", Rpt)
    End Sub

    <Fact>
    Public Sub PublishedReportIsFiledInItsFolder()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim folder As String = NewName("Sales")
        Dim folderID As Integer = AddFolder(client, folder)

        Publish(client, folderID, folder, "Orders")

        ' The folder was just created by this test, so Single fails if the save stored no document
        ' or stored more than one.
        Dim doc As Document = Document.GetDocumentByFolderID(folderID).Single()
        Assert.Equal("Orders", doc.Title)
        Assert.Equal("Crystal Report", doc.ReportType)
        ' The posted viewer choice "optViewerCR" is expected to be stored as "CRWebViewer".
        Assert.Equal("CRWebViewer", doc.Viewer)
        ' A successful save redirects to Home with "nodeValue=D" and the new document's ID. The
        ' other tests parse the document ID from this URL.
        Assert.Contains("Home.aspx?nodeValue=D" & doc.ID, client.Url)
        Assert.True(File.Exists(Path.Combine(BasePath, "ReportFolders", folder, "orders.rpt")))
    End Sub

    <Fact>
    Public Sub DynamicParameterIsSavedForTheReportsParameter()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim folder As String = NewName("Sales")
        Publish(client, AddFolder(client, folder), folder, "Orders")
        ' The new document's ID is read from the redirect URL checked in the test above, for
        ' example "nodeValue=D17" gives 17.
        Dim docID As Integer = CInt(Regex.Match(client.Url, "nodeValue=D(\d+)").Groups(1).Value)
        Dim server As String = NewName("Regions")
        client.Get("/EditConnection.aspx?Mode=A")   ' a pick-list connection (type 1) on SQL Server (data source 0)
        ' The connection's server name is unique, so the dynamic parameter page can later tell
        ' this connection apart from others by its text.
        client.Post(New Dictionary(Of String, String) From {
            {"cboConnectionType", "1"}, {"ASPxTxtServerName", server}, {"ASPxTxtDatabaseName", "Sales"}, {"cboDataSource", "0"}, {"ASPxbtnOk", "OK"}})

        client.Get("/EditDynamicParameter.aspx?Mode=A&ReportId=" & docID)
        ' The connection list shows each connection by its server name, with the connection's ID
        ' as the option value. That ID is what gets posted and then compared at the end.
        Dim connectionID As String = Regex.Match(client.Html, "<option value=""(\d+)"">" & server & "<").Groups(1).Value
        Dim sql As String = "SELECT Code AS ValueColumn, Name AS DescriptionColumn FROM Regions"
        ' "Region" is the one parameter declared in the uploaded report, so it is the name offered
        ' in the parameter list.
        client.Post(New Dictionary(Of String, String) From {{"ddlParameterList", "Region"}, {"ddlServerName", connectionID}, {"txtSQL", sql}, {"btnOK", "OK"}})

        Assert.Contains("<td>Region</td><td>" & sql & "</td>", client.Html)   ' back on the document's Dynamic Parameters tab
        Dim saved As DynamicParameter = DynamicParameter.GetDynamicParametersByReportID(docID).Single()
        Assert.Equal("Region", saved.ParameterName)
        Assert.Equal(CInt(connectionID), saved.ConnectionID)
        Assert.Equal(sql, saved.LookupSQL)
    End Sub

    ''' <summary>The text boxes of the current page with the values they show, as a browser posts them back.</summary>
    Private Shared Function TextBoxes(ByVal html As String) As Dictionary(Of String, String)
        ' A later tag with the same name overwrites an earlier one. A tag with no value attribute
        ' maps to an empty string.
        Dim fields As New Dictionary(Of String, String)
        ' Only inputs with a double-quoted type="text" are collected. Check boxes, radio buttons,
        ' the tree and the button must be added by the caller.
        For Each tag As Match In Regex.Matches(html, "<input [^>]*type=""text""[^>]*>")
            ' The value is HTML-decoded so that posting it back sends what the browser shows. For
            ' example, value="a&amp;b" posts as "a&b".
            fields(Regex.Match(tag.Value, "name=""([^""]*)""").Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(tag.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        Return fields
    End Function

    <Fact>
    Public Sub AlternatePasswordIsShownDecryptedAndSavedAgainAsItWasWhenPasswordsAreEncrypted()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim folder As String = NewName("Sales")
        Publish(client, AddFolder(client, folder), folder, "Orders")
        Dim docID As Integer = CInt(Regex.Match(client.Url, "nodeValue=D(\d+)").Groups(1).Value)
        Dim config As String = Path.Combine(BasePath, "Data", "Dorveno.config")
        ' The config file's text is kept so that the Finally block can write it back. This happens
        ' even when an assertion fails, so the encryption setting does not leak into other tests.
        Dim before As String = File.ReadAllText(config)
        Try
            Dorveno.RSCommon.UpdateDorvenoConfig("EncryptPasswords", "1")
            For Each password As String In {"s3cret", Nothing}   ' set on one edit, then kept as shown on the next
                ' Each pass reloads the edit page, so the second pass sees what the first one
                ' saved.
                client.Get("/EditPublishedReport.aspx?Mode=C&ReportId=" & docID)
                Dim fields As Dictionary(Of String, String) = TextBoxes(client.Html)
                ' The first pass types in a login and password. The second pass changes nothing,
                ' so the post carries the password exactly as the page shows it.
                If password IsNot Nothing Then
                    fields("txtDBLogin") = "reader"
                    fields("txtDBPassword") = password
                Else
                    ' With encryption on, the page must show the stored password decrypted.
                    ' Otherwise re-posting it would save the encrypted text as if it were a new
                    ' password.
                    Assert.Equal("s3cret", fields("txtDBPassword"))
                End If
                ' These fields are not text boxes, so TextBoxes did not collect them and they are
                ' set here by hand.
                fields("DefaultViewer") = "optViewerCR"
                fields("chkActive") = "on"
                fields("RadTreeFolders$chk") = NodePath(client.Html, folder)
                fields("btnSave") = "Save"
                client.Post(fields)
                RSBase.PurgeCache("")
                ' The stored option holds encrypted text, and decrypting it must give "s3cret"
                ' after both passes. After the second pass this shows that posting the shown value
                ' back leaves the password unchanged.
                Assert.Equal("s3cret", Dorveno.Common.Crypto.DecryptData(DocumentOption.GetOptionValueByReportIDAndDescription(docID, "AlternateDBPassword")))
            Next
        Finally
            File.WriteAllText(config, before)
        End Try
    End Sub

    <Fact>
    Public Sub EmptyTitleIsRefused()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim folder As String = NewName("Sales")
        Dim folderID As Integer = AddFolder(client, folder)

        Publish(client, folderID, folder, "")

        ' The refusal must happen before anything is stored: the page shows the message, no
        ' document row exists and the upload was not written to the folder.
        Assert.Contains("* Title is required.", client.Html)
        Assert.Empty(Document.GetDocumentByFolderID(folderID))
        Assert.False(File.Exists(Path.Combine(BasePath, "ReportFolders", folder, "orders.rpt")))
    End Sub

    <Fact>
    Public Sub NewFolderShowsInTheTree()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim folder As String = NewName("Finance")

        Dim folderID As Integer = AddFolder(client, folder)

        ' Adding a folder also creates a directory with the folder's name under ReportFolders.
        Assert.True(Directory.Exists(Path.Combine(BasePath, "ReportFolders", folder)))
        ' The add page is loaded again so that its tree is built after the new folder exists.
        client.Get("/EditFolders.aspx?Mode=A")
        Assert.NotEqual("", NodePath(client.Html, folder))
    End Sub

    <Fact>
    Public Sub MovedDocumentIsUnderItsNewFolder()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim source As String = NewName("Sales")
        Dim target As String = NewName("Archive")
        Dim sourceID As Integer = AddFolder(client, source)
        Dim targetID As Integer = AddFolder(client, target)
        Publish(client, sourceID, source, "Orders")
        Dim docID As Integer = CInt(Regex.Match(client.Url, "nodeValue=D(\d+)").Groups(1).Value)

        ' The move page takes the document ID, its current folder ID and its file name from the
        ' query string.
        client.Get("/MoveDocument.aspx?DocID=" & docID & "&FolderID=" & sourceID & "&DocName=orders.rpt")
        ' The target node's value is read from the move page's own tree.
        client.Post(New Dictionary(Of String, String) From {{"RadTreeFolders$chk", NodePath(client.Html, target)}, {"btnSave", "Move"}})

        ' Both sides are checked: the data row is moved to the target folder, and the file is
        ' moved from the source directory to the target one.
        Assert.Contains(Document.GetDocumentByFolderID(targetID), Function(d) d.ID = docID)
        Assert.Empty(Document.GetDocumentByFolderID(sourceID))
        Assert.True(File.Exists(Path.Combine(BasePath, "ReportFolders", target, "orders.rpt")))
        Assert.False(File.Exists(Path.Combine(BasePath, "ReportFolders", source, "orders.rpt")))
    End Sub

    ''' <summary>A plain user (no role) named prefix and a short guid; returns the login.</summary>
    Private Shared Function AddPlainUser(ByVal prefix As String) As String
        ' Unlike NewName, there is no space between the prefix and the 8 hex digits, so the result
        ' can serve as a login and as the local part of the mail address.
        Dim login As String = prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
        User.InsertUser(New User(0, login, "Plain", "User", login & "@example.com", "pw", False, True, Date.Now, 0, "", "", "", ""))
        Return login
    End Function

    <Fact>
    Public Sub SpreadsheetAndLayoutAreShownOnlyInASessionWithARightToIt()
        Dim admin As SiteClient = SiteClient.SignedOn()
        Dim folder As String = NewName("Sheets")
        Dim folderID As Integer = AddFolder(admin, folder)
        ' The file is written straight into the folder's directory and its row is inserted
        ' straight into the data, so no publish page is involved. The viewer is expected to show
        ' the text "West,70".
        File.WriteAllText(Path.Combine(BasePath, "ReportFolders", folder, "sheet.xlsx"), "Region,Amount" & vbLf & "West,70" & vbLf)
        Dim docID As Integer = Document.InsertDocument(New Document(0, folderID, "sheet.xlsx", "Sheet", "A spreadsheet", "Excel", "Tester", "tester@localhost", "", True, "admin", Now))
        File.WriteAllText(Path.Combine(BasePath, "ReportFolders", folder, "layout.repx"), "<?xml version=""1.0""?><XtraReportsLayoutSerializer Name=""SalesLayout"" />")
        Dim layoutID As Integer = Document.InsertDocument(New Document(0, folderID, "layout.repx", "Layout", "A layout", "Dorveno Report", "Tester", "tester@localhost", "", True, "admin", Now))
        Dim granted As String = AddPlainUser("sheetreader")
        ' Only the granted user gets a right to the folder. The other user, added below, gets
        ' none.
        UserFolderSecurity.InsertUserFolderSecurity(User.GetUserByUserName(granted).ID, folderID, "admin")

        ' Both the administrator and the user with the folder right must see each document's
        ' content.
        admin.Get("/ExcelViewer.aspx?DocID=" & docID)
        Assert.Contains("West,70", admin.Html)
        Dim reader As SiteClient = SiteClient.SignedOn(granted)
        reader.Get("/ExcelViewer.aspx?DocID=" & docID)
        Assert.Contains("West,70", reader.Html)
        reader.Get("/ReportViewer.aspx?DocID=" & layoutID)
        Assert.Contains("SalesLayout", reader.Html)

        ' A user with no right to the folder must see neither document's content.
        Dim other As SiteClient = SiteClient.SignedOn(AddPlainUser("sheetother"))
        other.Get("/ExcelViewer.aspx?DocID=" & docID)
        Assert.DoesNotContain("West,70", other.Html)
        other.Get("/ReportViewer.aspx?DocID=" & layoutID)
        Assert.DoesNotContain("SalesLayout", other.Html)
        admin.Get("/TestSignOn.aspx?end=1")   ' the session ends, the sign-on cookie stays
        admin.Get("/ExcelViewer.aspx?DocID=" & docID)
        ' Once the session has ended, the viewer sends the client to the sign-on page even though
        ' the sign-on cookie is still sent. The check therefore depends on the session, not on the
        ' cookie alone.
        Assert.Contains("/SignOn.aspx", admin.Url)
        Assert.DoesNotContain("West,70", admin.Html)
        admin.Get("/ReportViewer.aspx?DocID=" & layoutID)
        Assert.DoesNotContain("SalesLayout", admin.Html)
    End Sub

    <Fact>
    Public Sub ExportViewerRunsAReportOnlyForAUserWithARightToIt()
        Dim admin As SiteClient = SiteClient.SignedOn()
        Dim folder As String = NewName("Sales")
        Dim folderID As Integer = AddFolder(admin, folder)
        Publish(admin, folderID, folder, "Orders")
        Dim docID As Integer = CInt(Regex.Match(admin.Url, "nodeValue=D(\d+)").Groups(1).Value)
        Dim granted As String = AddPlainUser("exportreader")
        ' As in the viewer test above, only the granted user is given a right to the report's
        ' folder.
        UserFolderSecurity.InsertUserFolderSecurity(User.GetUserByUserName(granted).ID, folderID, "admin")

        Dim reader As SiteClient = SiteClient.SignedOn(granted)
        reader.Get("/CRViewerPDF.aspx?DocID=" & docID & "&viewer=csv")
        Assert.Contains("$Region", reader.Html)   ' asked for the report's parameter
        Dim other As SiteClient = SiteClient.SignedOn(AddPlainUser("exportother"))
        other.Get("/CRViewerPDF.aspx?DocID=" & docID & "&viewer=csv")
        ' A user with no right is redirected to the error page with this code and is never asked
        ' for the report's parameter.
        Assert.Contains("/ApplicationError.aspx?Error=024", other.Url)
        Assert.DoesNotContain("$Region", other.Html)
    End Sub

End Class
