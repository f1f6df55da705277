Imports System.IO
Imports System.Text.RegularExpressions
Imports FenreNix

''' <summary>
''' Home and the report viewers over HTTP with a signed-on administrator, on
''' documents the tests publish under BasePath\ReportFolders\HomeTests.
''' </summary>
Public Class HomeTests

    ''' <summary>
    ''' Read once per process. Every file the tests write or read is built from it with
    ''' Path.Combine, which throws if the setting is missing.
    ''' </summary>
    Private Shared ReadOnly BasePath As String = Configuration.ConfigurationManager.AppSettings("BasePath")
    ''' <summary>
    ''' Lazy runs the Seed constructor once, on the first read of Value, even when tests run in
    ''' parallel. If the constructor throws, every later Value rethrows that same exception, so the
    ''' remaining tests fail the same way.
    ''' </summary>
    Private Shared ReadOnly Seeded As New Lazy(Of Seed)(Function() New Seed())

    ''' <summary>The seeded folders, report files and documents (the document IDs by title).</summary>
    Private Class Seed
        ''' <summary>
        ''' The ID of the HomeTests folder. Tests that insert extra documents put them here so they
        ''' show under the same tree node.
        ''' </summary>
        Public ReadOnly FolderID As Integer
        ''' <summary>
        ''' Title to document ID, filled by Add. Titles act as keys, so a second Add with the same
        ''' title would replace the earlier ID.
        ''' </summary>
        Public ReadOnly Docs As New Dictionary(Of String, Integer)
        ''' <summary>
        ''' Stored on the Linked orders document as its RSExpressUniqueKey option. The direct-link
        ''' tests append it to the URL, and they use a different value to get a refusal.
        ''' </summary>
        Public Const RSExpressKey As String = "0123456789abcdef0123456789abcdef"

        ''' <summary>
        ''' The constructor runs in a fixed order. It creates both folders first, because Add needs
        ''' their IDs. It then writes the report files, inserts the documents, and adds the options
        ''' that need the document IDs. It waits for the site restart last. File.WriteAllText does
        ''' not create directories, so ReportFolders\HomeTests and ReportFolders\HomeTestsSecured
        ''' must already exist when these lines run; this constructor creates only HomeTestsOut.
        ''' </summary>
        Public Sub New()
            Dim admin As User = User.GetUserByUserName("admin")
            FolderID = DocumentFolder.InsertIntoDB("HomeTests", 1, "Folder of the Home tests", admin)
            Dim securedID As Integer = DocumentFolder.InsertIntoDB("HomeTestsSecured", 1, "Folder with row security", admin)
            ' One table fragment shared by every report file. It defines Region and a numeric
            ' Amount with three rows (North 20, South 80, East 50), and the tests look for these
            ' exact pairs, such as "<td>South</td><td>80</td>".
            Dim orders As String = "<table name=""Orders""><field name=""Region""/><field name=""Amount"" type=""number""/></table><rows>" &
                "<row Orders.Region=""North"" Orders.Amount=""20""/><row Orders.Region=""South"" Orders.Amount=""80""/><row Orders.Region=""East"" Orders.Amount=""50""/></rows>"
            Dim dir As String = Path.Combine(BasePath, "ReportFolders", "HomeTests")
            File.WriteAllText(Path.Combine(dir, "orders.rpt"), "<report title=""Orders"">" & orders & "</report>")
            ' The selection keeps rows whose Region equals the Region parameter. The three
            ' defaults list every region, and the prompt text "Pick a region" is what the
            ' parameter tests search for.
            File.WriteAllText(Path.Combine(dir, "byregion.rpt"), "<report title=""Orders by region""><selection>{Orders.Region} = {?Region}</selection>" &
                "<parameter name=""Region"" prompt=""Pick a region""><default value=""North""/><default value=""South""/><default value=""East""/></parameter>" & orders & "</report>")
            ' These files hold plain text whatever their extension. The viewer tests only assert
            ' that this text, such as "North,20" or the letter's sentence, reaches the page.
            File.WriteAllText(Path.Combine(dir, "layout.repx"), "<?xml version=""1.0""?><XtraReportsLayoutSerializer Name=""SalesLayout"" />")
            File.WriteAllText(Path.Combine(dir, "sheet.xlsx"), "Region,Amount" & vbLf & "North,20" & vbLf)
            File.WriteAllText(Path.Combine(dir, "letter.docx"), "Dear reader, the quarterly letter.")
            ' The secured folder gets its own copy with a distinct title, so the row-security test
            ' can find it by search without matching the plain Orders document.
            File.WriteAllText(Path.Combine(BasePath, "ReportFolders", "HomeTestsSecured", "orders.rpt"), "<report title=""Secured orders"">" & orders & "</report>")

            ' Several documents share orders.rpt under different titles, so each can carry its own
            ' options without changing how the others run.
            Add(FolderID, "orders.rpt", "HT Orders", "Crystal Report", "Orders of every region")
            Add(FolderID, "byregion.rpt", "HT Orders by region", "Crystal Report", "Orders of one region")
            Add(FolderID, "orders.rpt", "HT Mailed orders", "Crystal Report", "Sent to a file and by e-mail")
            Add(FolderID, "orders.rpt", "HT Restricted orders", "Crystal Report", "Not to be exported")
            Add(FolderID, "byregion.rpt", "HT Linked orders", "Crystal Report", "Opened by its direct link")
            Add(FolderID, "layout.repx", "HT Layout", "Dorveno Report", "An XtraReport layout")
            Add(FolderID, "sheet.xlsx", "HT Sheet", "Excel", "A spreadsheet")
            Add(FolderID, "letter.docx", "HT Letter", "Word", "A Word document")
            Add(securedID, "orders.rpt", "HT Secured orders", "Crystal Report", "Orders under row security")

            ' The send-to-file path contains the [DocID] token. The send-to-file test opens the
            ' document with viewer=csv and then expects Mailed_<id>.csv in HomeTestsOut, so that
            ' test relies on both the token and the extension being replaced.
            Dim mailed As Integer = Docs("HT Mailed orders")
            Directory.CreateDirectory(Path.Combine(BasePath, "HomeTestsOut"))
            DocumentOption.InsertDocumentOption(mailed, "SendToFileEnabled", "True")
            DocumentOption.InsertDocumentOption(mailed, "SendToFile", Path.Combine(BasePath, "HomeTestsOut") & "\Mailed_[DocID].pdf")
            DocumentOption.InsertDocumentOption(mailed, "SendToFileOutputType", "4")
            DocumentOption.InsertDocumentOption(mailed, "SendToEmailEnabled", "True")
            DocumentOption.InsertDocumentOption(mailed, "SendToEmailOutputType", "2")
            DocumentOption.InsertDocumentOption(mailed, "SendToEmailFrom", "portal@localhost")
            DocumentOption.InsertDocumentOption(mailed, "SendToEmailTo", "boss@example.com")
            ' The subject includes the document ID, so the mail test can pick this run's message
            ' out of every .eml file in Data\Mail.
            DocumentOption.InsertDocumentOption(mailed, "SendToEmailSubject", "HT mailed " & mailed)
            DocumentOption.InsertDocumentOption(mailed, "SendToEmailMessage", "The orders")
            ' Read by the export-restriction test, which expects the tab's export button to be
            ' rendered disabled.
            DocumentOption.InsertDocumentOption(Docs("HT Restricted orders"), "CRViewerExport", "no")
            DocumentOption.InsertDocumentOption(Docs("HT Linked orders"), "RSExpressUniqueKey", RSExpressKey)
            ' Row security for role 1 on the secured folder keeps only Orders.Region = North. The
            ' row-security test expects the North row and a selection formula naming North.
            RowSecurity.InsertRowSecurityFromGrid(1, securedID, "Orders", "Region", "=", "North")

            ' The site keeps folders cached for ten minutes; a new start of the application (as after a
            ' deployment) reads the folders published here. The tests' copy of the site is BasePath itself;
            ' the restart is seen when a session begun before it is gone (Home sends to SignOn).
            Dim config As String = Path.Combine(BasePath, "web.config")
            ' Without a web.config the restart wait is skipped, and only the retry loop in
            ' OpenHome waits for the folder to show.
            If File.Exists(config) Then
                ' The watcher signs on before the timestamp is touched. Its session can only end
                ' through the restart that a changed web.config causes in ASP.NET, so losing it
                ' shows the restart has happened.
                Dim watcher As SiteClient = SiteClient.SignedOn()
                watcher.Get("/Home.aspx")
                File.SetLastWriteTimeUtc(config, DateTime.UtcNow)
                ' Up to 60 polls 500 ms apart, about 30 seconds. If Home never sends the watcher
                ' to SignOn, the loop ends quietly and seeding still completes.
                For i As Integer = 1 To 60
                    Threading.Thread.Sleep(500)
                    watcher.Get("/Home.aspx")
                    If watcher.Url.Contains("SignOn.aspx") Then Exit For
                Next
            End If
        End Sub

        ''' <summary>
        ''' ID 0 marks a new document. The ID returned by InsertDocument is stored under the title
        ''' for Doc and the tests.
        ''' </summary>
        Private Sub Add(ByVal folder As Integer, ByVal file As String, ByVal title As String, ByVal type As String, ByVal description As String)
            Docs(title) = Document.InsertDocument(New Document(0, folder, file, title, description, type, "Tester", "tester@localhost", "", True, "admin", Now))
        End Sub
    End Class

    ''' <summary>
    ''' The first call seeds everything. An unknown title throws KeyNotFoundException.
    ''' </summary>
    Private Shared Function Doc(ByVal title As String) As Integer
        Return Seeded.Value.Docs(title)
    End Function

    ''' <summary>Home for a signed-on administrator, once the site shows the seeded folder.</summary>
    Private Shared Function OpenHome() As SiteClient
        ' Reading Value seeds, and waits for the restart, before any client below signs on.
        Dim docs As Dictionary(Of String, Integer) = Seeded.Value.Docs   ' publishes the test documents once
        ' Each attempt signs on a new client and reloads Home, up to 20 times at 500 ms (about 10
        ' seconds). It returns the first client whose page links the HomeTests folder.
        For i As Integer = 1 To 20
            Dim client As SiteClient = SiteClient.SignedOn()
            client.Get("/Home.aspx")
            If client.Html.Contains(">HomeTests</a>") Then Return client
            Threading.Thread.Sleep(500)
        Next
        Throw New Exception("Home never showed the seeded folder HomeTests")
    End Function

    ''' <summary>The tree's index path of the node shown with this text, as its postback arguments name it.</summary>
    Private Shared Function NodePath(ByVal html As String, ByVal text As String) As String
        ' Matches the anchor whose postback argument ends in click:<path>') followed by exactly
        ' this text and </a>. For example, a node at click:0_3 gives "0_3", and "HT Orders" does
        ' not match the "HT Orders by region" node. A failed match returns "", which tests check
        ' with NotEqual.
        Return Regex.Match(html, "click:([0-9_]+)&#39;\)"">" & Regex.Escape(text) & "</a>").Groups(1).Value
    End Function

    ''' <summary>
    ''' Pairs name, value, name, value into form fields; for example, Fields("a","1","b","2") gives
    ''' a=1 and b=2. With no arguments the loop bound is -2, so the dictionary is empty. With an odd
    ''' count the last name is dropped, and a repeated name keeps its last value.
    ''' </summary>
    Private Shared Function Fields(ParamArray pairs As String()) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i As Integer = 0 To pairs.Length - 2 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        Return d
    End Function

    ''' <summary>Adds a folder through EditFolders under the folder the tree shows at parentPath ("0" the root); returns its ID.</summary>
    Private Shared Function AddFolder(ByVal client As SiteClient, ByVal name As String, ByVal parentPath As String) As Integer
        ' The GET loads the add-folder form that the Post then submits, with the parent chosen by
        ' its tree path.
        client.Get("/EditFolders.aspx?Mode=A")
        client.Post(Fields("txtFolderName", name, "RadTreeFolders$chk", parentPath, "btnSave", "Save"))
        ' The new ID is read from the URL the save ends on, nodeValue=F<id>. If the save lands
        ' anywhere else, CInt("") throws.
        Return CInt(Regex.Match(client.Url, "nodeValue=F(\d+)").Groups(1).Value)
    End Function

    ''' <summary>A new user holding only a new role with the flags given and the folder granted to it; returns the login.</summary>
    Private Shared Function NewUserWithFolder(ByVal folderID As Integer, ByVal publisher As Boolean, Optional ByVal administrator As Boolean = False) As String
        ' Eight hex digits of a GUID make the login unique across runs, and the role is named
        ' after it.
        Dim login As String = "user" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim roleID As Integer = SecurityRole.InsertSecurityRole(login & "role", "", False, administrator, publisher, False, 0)
        FolderSecurity.InsertFolderSecurity(roleID, folderID)
        User.InsertUser(New User(0, login, "Test", "User", "", "pw", False, True, Now, 0, "", "", "", ""))
        ' The user is looked up by login because InsertUser's result is not used here.
        UserRoles.InsertUserRole(roleID, User.GetUserByUserName(login).ID, 0, 0, "admin")
        Return login
    End Function

    ''' <summary>Searches Home for the title and runs the first document found.</summary>
    Private Shared Function RunFromSearch(ByVal client As SiteClient, ByVal title As String) As String
        ' The search posts the title. The regex then finds the postback target of the run link
        ' whose text is the title followed directly by "<", so "HT Orders" does not pick "HT
        ' Orders by region". The second Post raises that target with no extra fields and returns
        ' the resulting page.
        client.Post(Fields("aspxtxtSearch", title, "aspxbtnSearch", "Search"))
        Dim target As String = Regex.Match(client.Html, "(repeaterSearch\$ctl\d+\$lnkbtnRunSearch)&#39;,&#39;&#39;\)"">" & Regex.Escape(title) & "<").Groups(1).Value
        Return client.Post(Fields(), target)
    End Function

    ''' <summary>The exported file a viewer sent the browser to (BasePath\Data\ScheduledOutput\name).</summary>
    Private Shared Function SentFile(ByVal client As SiteClient) As String
        ' Checks that the viewer redirected to a temporary output file. The last URL segment is
        ' unescaped and mapped back onto the disk under BasePath.
        Assert.Contains("/Data/ScheduledOutput/rstmp", client.Url)
        Return Path.Combine(BasePath, "Data", "ScheduledOutput", Uri.UnescapeDataString(New Uri(client.Url).Segments.Last()))
    End Function

    ' ---- tree, details, favourites, search

    <Fact>
    Public Sub TreeShowsTheSeededFolderExpandsItAndItsMenuRunsTheDocumentInATab()
        Dim client As SiteClient = OpenHome()
        ' The folder must be expanded before its documents' nodes exist in the HTML for NodePath
        ' to find.
        client.Post(Fields(), "RadTreeFolders", "expand:" & NodePath(client.Html, "HomeTests"))
        Dim node As String = NodePath(client.Html, "HT Orders")
        Assert.NotEqual("", node)
        ' The menu argument names the node, the menu and the item index within that menu.
        client.Post(Fields(), "RadTreeFolders", "menu:" & node & ":DocumentAdmin:0")   ' Run Document
        Assert.Contains("<span class=""dxtcTab dxtcActiveTab"">HT Orders</span>", client.Html)
        Assert.Contains("<td>South</td><td>80</td>", client.Html)
    End Sub

    <Fact>
    Public Sub DocumentShowsItsDetailsAndIsAddedToAndRemovedFromTheFavourites()
        Dim client As SiteClient = OpenHome()
        ' A second user favourites the same document, so the final assertion can show that
        ' deleting the administrator's favourite leaves the other user's row in place.
        Dim otherID As Integer = User.GetUserByUserName(NewUserWithFolder(Seeded.Value.FolderID, False)).ID
        DocumentFavorite.InsertDocumentFavorite(Doc("HT Orders"), otherID)   ' another user's favorite of the same document
        client.Post(Fields(), "RadTreeFolders", "click:" & NodePath(client.Html, "HomeTests"))
        client.Post(Fields(), "RadTreeFolders", "click:" & NodePath(client.Html, "HT Orders"))
        Assert.Contains("<b>Description:</b> Orders of every region", client.Html)

        ' The image button is posted with .x and .y coordinates, as a browser submits an image
        ' input.
        client.Post(Fields("imgbtnAddFavorite.x", "1", "imgbtnAddFavorite.y", "1"))
        client.Get("/Home.aspx")
        ' Captures the repeater item prefix of the HT Orders favourite, so the delete link of that
        ' same item can be raised below.
        Dim favourite As Match = Regex.Match(client.Html, "(repeaterFavorites\$ctl\d+)\$lnkbtnRunFav&#39;,&#39;&#39;\)"">HT Orders<")
        Assert.True(favourite.Success)
        client.Post(Fields(), favourite.Groups(1).Value & "$lnkbtnDeleteFav")
        Assert.DoesNotContain("lnkbtnRunFav&#39;,&#39;&#39;)"">HT Orders<", client.Html)
        Assert.Contains(Doc("HT Orders"), DocumentFavorite.GetDocumentFavoriteByUserID(otherID).Select(Function(f) f.DocumentID))
    End Sub

    <Fact>
    Public Sub SearchFindsADocumentByItsTitle()
        Dim client As SiteClient = OpenHome()
        ' The partial title "HT Orders by" matches the by-region document but not the mailed one,
        ' which the second assertion checks.
        client.Post(Fields("aspxtxtSearch", "HT Orders by", "aspxbtnSearch", "Search"))
        Assert.Contains("lnkbtnRunSearch&#39;,&#39;&#39;)"">HT Orders by region</a>", client.Html)
        Assert.DoesNotContain(">HT Mailed orders<", client.Html)
    End Sub

    ' ---- parameter prompt, row security

    <Fact>
    Public Sub ParameterPromptRefusesAMissingValueAndTheReportUsesTheValueGiven()
        Dim client As SiteClient = OpenHome()
        client.Get("/CRViewerPDF.aspx?DocID=" & Doc("HT Orders by region") & "&viewer=csv&paramType=RS")
        Assert.Contains("<legend>Pick a region</legend>", client.Html)
        Assert.Contains("<option  value=""South"">South</option>", client.Html)

        ' P0N names the parameter and P0 carries its value. This first post leaves out P0 to get
        ' the missing-parameter message.
        client.Post(Fields("btnRunReport", "Run Report", "P0N", "Region"))
        Assert.Contains("There are some missing parameters", client.Html)

        client.Post(Fields("btnRunReport", "Run Report", "P0N", "Region", "P0", "South"))
        ' The CSV quotes every field and holds only the header and the South row, as the selection
        ' keeps only South.
        Assert.Equal(New String() {"""Region"",""Amount""", """South"",""80"""}, File.ReadAllLines(SentFile(client)))
    End Sub

    <Fact>
    Public Sub ReportInAHomeTabAsksForItsParameterFirst()
        Dim client As SiteClient = OpenHome()
        RunFromSearch(client, "HT Orders by region")
        Assert.Contains("Pick a region", client.Html)
        ' The prompt's field names carry a generated container prefix, so they are matched by
        ' their $Region and $prompt suffixes.
        Dim answer As String = Regex.Match(client.Html, "name=""([^""]+\$Region)""").Groups(1).Value
        Dim ok As String = Regex.Match(client.Html, "name=""([^""]+\$prompt)""").Groups(1).Value
        client.Post(Fields(answer, "South", ok, "OK"))
        Assert.Contains("<td>South</td><td>80</td>", client.Html)
        Assert.DoesNotContain("<td>North</td>", client.Html)
    End Sub

    <Fact>
    Public Sub DynamicParameterOnADsnConnectionOffersTheLookupRowsInAHomeTab()
        Dim client As SiteClient = OpenHome()
        ' A SQLite report database reached through unixODBC, its DSN in the odbc.ini that ODBCINI names (tests/run.sh).
        Dim database As String = Path.Combine(BasePath, "HomeTestsRegions.sqlite")
        Using connection As New Odbc.OdbcConnection("Driver=SQLite3;Database=" & database)
            connection.Open()
            Call New Odbc.OdbcCommand("CREATE TABLE Regions (Code TEXT, Name TEXT)", connection).ExecuteNonQuery()
            For Each region As String() In {New String() {"North", "Northern region"}, New String() {"East", "Eastern region"}}
                Dim insert As New Odbc.OdbcCommand("INSERT INTO Regions VALUES (?, ?)", connection)
                insert.Parameters.AddWithValue("Code", region(0))
                insert.Parameters.AddWithValue("Name", region(1))
                insert.ExecuteNonQuery()
            Next
        End Using
        ' The whole odbc.ini is rewritten with one DSN, named like the connection created below,
        ' so that name resolves to this database file.
        File.WriteAllText(Environment.GetEnvironmentVariable("ODBCINI"), "[HomeTestsRegions]" & vbLf & "Driver=SQLite3" & vbLf & "Database=" & database & vbLf)
        Dim docID As Integer = Document.InsertDocument(New Document(0, Seeded.Value.FolderID, "byregion.rpt", "HT Regions from a DSN", "Pick list from a DSN", "Crystal Report", "Tester", "tester@localhost", "", True, "admin", Now))
        Dim connectionID As Integer = DataConnection.InsertDatabaseConnection("HomeTestsRegions", "", "", "", "DSN", "PickList", "", False, "", "")
        ' The lookup query aliases its columns to ValueColumn and DescriptionColumn, and the
        ' prompt reads its list from those two columns.
        DynamicParameter.InsertDynamicParameter(New DynamicParameter(0, docID, connectionID, "Region", "SELECT Code AS ValueColumn, Name AS DescriptionColumn FROM Regions"))

        RunFromSearch(client, "HT Regions from a DSN")
        Assert.Contains("<span class=""crDefaults"">(North, East)</span>", client.Html)   ' the lookup rows in place of the report's own defaults
        Dim answer As String = Regex.Match(client.Html, "name=""([^""]+\$Region)""").Groups(1).Value
        Dim ok As String = Regex.Match(client.Html, "name=""([^""]+\$prompt)""").Groups(1).Value
        client.Post(Fields(answer, "East", ok, "OK"))
        Assert.Contains("<td>East</td><td>50</td>", client.Html)
        Assert.DoesNotContain("<td>North</td>", client.Html)
    End Sub

    <Fact>
    Public Sub RowSecurityOfTheUsersRoleNarrowsTheSelection()
        Dim client As SiteClient = OpenHome()
        RunFromSearch(client, "HT Secured orders")
        ' The shown formula has the row-security value North substituted for the parameter.
        Assert.Contains("Selection formula: {Orders.Region} = &#39;North&#39;", client.Html)
        Assert.Contains("<td>North</td><td>20</td>", client.Html)
        Assert.DoesNotContain("<td>South</td>", client.Html)
    End Sub

    ' ---- exports, send to file and e-mail, restrictions

    <Fact>
    Public Sub PdfExportIsAPdf()
        Dim client As SiteClient = OpenHome()
        client.Get("/CRViewerPDF.aspx?DocID=" & Doc("HT Orders") & "&viewer=pdf")
        Assert.EndsWith(".pdf", SentFile(client))
        ' After the redirect, Html holds the response body, so a PDF begins with its %PDF header.
        Assert.StartsWith("%PDF", client.Html)  ' the browser is sent the file itself
    End Sub

    <Fact>
    Public Sub SendToFileAndSendToEmailWriteTheFileAndTheMail()
        Dim id As Integer = Doc("HT Mailed orders")
        Dim client As SiteClient = OpenHome()
        client.Get("/CRViewerPDF.aspx?DocID=" & id & "&viewer=csv")
        Assert.Contains("""East"",""50""", File.ReadAllText(Path.Combine(BasePath, "HomeTestsOut", "Mailed_" & id & ".csv")))
        ' At least one message in Data\Mail must carry this document's subject line.
        Assert.Contains(Directory.GetFiles(Path.Combine(BasePath, "Data", "Mail"), "*.eml"),
                        Function(f) File.ReadAllText(f).Contains("Subject: HT mailed " & id))
    End Sub

    <Fact>
    Public Sub ExportRestrictionOfTheDocumentDisablesTheTabsExportButton()
        Dim client As SiteClient = OpenHome()
        RunFromSearch(client, "HT Restricted orders")
        ' \d allows for whichever tab number the export button received.
        Assert.Matches("<input disabled=""disabled"" id=""aspxbtnCustomExport\d""", client.Html)
    End Sub

    <Fact>
    Public Sub ExportButtonOfAReportTabExportsItsReport()
        Dim client As SiteClient = OpenHome()
        RunFromSearch(client, "HT Orders")
        ' The onclick is HTML-decoded and then split into the window.open URL prefix, the ID of
        ' the field supplying the document ID, and the suffix. The URL is rebuilt the way the
        ' browser would.
        Dim click As String = Net.WebUtility.HtmlDecode(Regex.Match(client.Html, "id=""aspxbtnCustomExport1""[^>]* onclick=""([^""]*)""").Groups(1).Value)
        Dim open As Match = Regex.Match(click, "window\.open\('([^']*)' \+ document\.getElementById\('(\w+)'\)\.value \+ '([^']*)'")
        Dim docID As String = Regex.Match(client.Html, "id=""" & open.Groups(2).Value & """[^>]* value=""(\d+)""").Groups(1).Value
        Assert.Equal(Doc("HT Orders").ToString(), docID)
        client.Get("/" & open.Groups(1).Value & docID & open.Groups(3).Value)
        Assert.StartsWith("%PDF", client.Html)
    End Sub

    ' ---- direct link

    <Fact>
    Public Sub DirectLinkOpensWithItsKeyAndParametersAndRefusesAWrongKey()
        Dim link As String = "/crviewer.aspx?DocID=" & Doc("HT Linked orders") & "&User=admin&Params=East&Key="
        OpenHome()
        ' A new client without sign-on; OpenHome was called only to make sure seeding and the
        ' restart are done.
        Dim client As New SiteClient   ' a direct link needs no session
        client.Get(link & Seed.RSExpressKey)
        Assert.Contains("<td>Region</td><td>East</td>", client.Html)
        Assert.Contains("<td>East</td><td>50</td>", client.Html)

        ' A wrong key must redirect to error 028 and show no report rows.
        client.Get(link & "fedcba9876543210fedcba9876543210")
        Assert.Contains("/ApplicationError.aspx?Error=028&", client.Url)
        Assert.DoesNotContain("<td>East</td><td>50</td>", client.Html)
    End Sub

    <Fact>
    Public Sub DirectLinkOfAnUnknownUserIsRefusedWithError002()
        OpenHome()
        Dim client As New SiteClient
        ' Even with the right key, an unknown user gets error 002.
        client.Get("/crviewer.aspx?DocID=" & Doc("HT Linked orders") & "&User=nobody&Params=East&Key=" & Seed.RSExpressKey)
        Assert.Contains("/ApplicationError.aspx?Error=002&", client.Url)
    End Sub

    ' ---- other documents

    <Fact>
    Public Sub LayoutAndSpreadsheetViewersShowTheirDocuments()
        Dim client As SiteClient = OpenHome()
        client.Get("/ReportViewer.aspx?DocID=" & Doc("HT Layout"))
        Assert.Contains("layout.repx", client.Html)
        ' The layout's XML appears HTML-encoded in the page.
        Assert.Contains("XtraReportsLayoutSerializer Name=&quot;SalesLayout&quot;", client.Html)
        client.Get("/ExcelViewer.aspx?DocID=" & Doc("HT Sheet"))
        Assert.Contains("North,20", client.Html)
    End Sub

    <Fact>
    Public Sub WordTabOpensBesideAnOpenSpreadsheetTab()
        Dim client As SiteClient = OpenHome()
        RunFromSearch(client, "HT Sheet")
        RunFromSearch(client, "HT Letter")
        ' Both documents' contents appear in the same page after the second run, one per tab.
        Assert.Contains("North,20", client.Html)   ' the spreadsheet tab stays open
        Assert.Contains("Dear reader, the quarterly letter.", client.Html)
    End Sub

    <Fact>
    Public Sub ScheduledCrystalOutputOpensInTheViewer()
        Dim folder As Integer = Seeded.Value.FolderID
        ' Overwrite is true, so the copy still succeeds when an earlier run left the file behind.
        File.Copy(Path.Combine(BasePath, "ReportFolders", "HomeTests", "orders.rpt"), Path.Combine(BasePath, "Data", "ScheduledOutput", "HomeTests_scheduled.rpt"), True)
        Dim client As SiteClient = OpenHome()
        client.Get("/ScheduledFile.aspx?FolderID=" & folder & "&Rpt=HomeTests_scheduled.rpt&FileType=rpt&JobID=0")
        Assert.Contains("<td>East</td><td>50</td>", client.Html)
        ' A file name that was never written must give the not-found message instead of an error
        ' page.
        client.Get("/ScheduledFile.aspx?FolderID=" & folder & "&Rpt=HomeTests_missing.pdf&FileType=pdf&JobID=0")
        Assert.Contains("The scheduled file could not be found", client.Html)
    End Sub

    ' ---- HomeTest

    <Fact>
    Public Sub HomeTestShowsTheNavigationTreeAndExpandsANode()
        ' No seeded documents are needed here, so this test signs on directly instead of using
        ' OpenHome.
        Dim client As SiteClient = SiteClient.SignedOn()
        client.Get("/HomeTest.aspx")
        Assert.Contains("<a href=""ScheduledReports.aspx"">Scheduled Reports</a>", client.Html)
        Assert.DoesNotContain(">Users</a>", client.Html)

        ' The postback argument t:2 expands the tree node at index 2. The Users link is only
        ' rendered after that.
        client.Post(New Dictionary(Of String, String), "rsTreeNav", "t:2")   ' expands Administration
        Assert.Contains("<a href=""Users.aspx"">Users</a>", client.Html)
    End Sub

    <Fact>
    Public Sub MoveDocumentMenuPassesAFileNameWithAnAmpersandWhole()
        Dim client As SiteClient = OpenHome()
        ' Inserted after Home loaded; the expand postback below renders the folder's current
        ' documents.
        Document.InsertDocument(New Document(0, Seeded.Value.FolderID, "R&D orders.rpt", "HT Ampersand file", "", "Crystal Report", "Tester", "tester@localhost", "", True, "admin", Now))
        client.Post(Fields(), "RadTreeFolders", "expand:" & NodePath(client.Html, "HomeTests"))
        client.Post(Fields(), "RadTreeFolders", "menu:" & NodePath(client.Html, "HT Ampersand file") & ":DocumentAdmin:2")   ' Move Document
        Assert.Contains("/MoveDocument.aspx", client.Url)
        ' The label shows the whole file name, encoded, so the name was not cut at the ampersand.
        Assert.Contains("id=""lblDocName"">R&amp;D orders.rpt<", client.Html)
    End Sub

    <Fact>
    Public Sub ExpandingAGrantedFolderShowsNoSubfolderTheUserIsNotGranted()
        Dim page As String = "/MoveDocument.aspx?DocID=" & Doc("HT Orders") & "&DocName=orders.rpt&FolderID="
        Dim admin As SiteClient = SiteClient.SignedOn()
        Dim granted As String = "HT granted " & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The parent path "0" adds the folder at the root. Before the subfolder is added, the form
        ' is loaded again so NodePath can read the new folder's tree path as its parent.
        Dim grantedID As Integer = AddFolder(admin, granted, "0")
        admin.Get("/EditFolders.aspx?Mode=A")
        AddFolder(admin, granted & " sub", NodePath(admin.Html, granted))
        ' The publisher's only role is granted the parent folder alone, never the subfolder.
        Dim publisher As SiteClient = SiteClient.SignedOn(NewUserWithFolder(grantedID, True))

        publisher.Get(page & grantedID)
        Assert.NotEqual("", NodePath(publisher.Html, granted))
        publisher.Post(Fields(), "RadTreeFolders", "expand:" & NodePath(publisher.Html, granted))
        Assert.DoesNotContain(">" & granted & " sub<", publisher.Html)
        admin.Get(page & grantedID)
        admin.Post(Fields(), "RadTreeFolders", "expand:" & NodePath(admin.Html, granted))
        Assert.Contains(">" & granted & " sub<", admin.Html)   ' the super user sees it
    End Sub

    <Fact>
    Public Sub ClickingAGrantedFolderOfARoleShowsNoSubfolderTheAdministratorIsNotGranted()
        Dim admin As SiteClient = SiteClient.SignedOn()
        Dim granted As String = "HT role folder " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim grantedID As Integer = AddFolder(admin, granted, "0")
        admin.Get("/EditFolders.aspx?Mode=A")
        AddFolder(admin, granted & " sub", NodePath(admin.Html, granted))
        ' This user's role has the administrator flag but is granted only the parent folder.
        Dim delegated As SiteClient = SiteClient.SignedOn(NewUserWithFolder(grantedID, False, True))

        delegated.Get("/EditRole.aspx?Mode=A")
        delegated.Post(Fields(), "RadTreeFolders", "click:" & NodePath(delegated.Html, granted))
        Assert.DoesNotContain(">" & granted & " sub<", delegated.Html)
        admin.Get("/EditRole.aspx?Mode=A")
        admin.Post(Fields(), "RadTreeFolders", "click:" & NodePath(admin.Html, granted))
        Assert.Contains(">" & granted & " sub<", admin.Html)   ' the super user sees it
    End Sub

    <Fact>
    Public Sub DeleteFolderMenuOfAUserWhoIsNoAdministratorLeavesTheFolder()
        Dim admin As SiteClient = OpenHome()
        Dim name As String = "HT kept " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim folderID As Integer = AddFolder(admin, name, "0")
        Dim viewer As SiteClient = SiteClient.SignedOn(NewUserWithFolder(folderID, False))
        viewer.Get("/Home.aspx")
        Dim node As String = NodePath(viewer.Html, name)
        Assert.NotEqual("", node)

        ' The delete is requested by a user whose role has neither flag, and the folder must
        ' survive it.
        viewer.Post(Fields(), "RadTreeFolders", "menu:" & node & ":Folder:2")   ' Delete Folder
        RSBase.PurgeCache("")
        Assert.NotNull(DocumentFolder.GetFolderByFolderID(folderID))
        ' The page returned by the delete postback still shows the folder's node.
        Assert.NotEqual("", NodePath(viewer.Html, name))
    End Sub

    <Fact>
    Public Sub LookupRowsWithAnAmpersandAreEncodedInTheParameterPrompt()
        Dim client As SiteClient = OpenHome()
        ' A GUID in the file name gives every run a new database, so CREATE TABLE never meets an
        ' existing table.
        Dim database As String = Path.Combine(BasePath, "HomeTestsDepartments" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".sqlite")
        Using connection As New Odbc.OdbcConnection("Driver=SQLite3;Database=" & database)
            connection.Open()
            Call New Odbc.OdbcCommand("CREATE TABLE Departments (Code TEXT, Name TEXT)", connection).ExecuteNonQuery()
            Call New Odbc.OdbcCommand("INSERT INTO Departments VALUES ('R&D', 'Research & Development')", connection).ExecuteNonQuery()
        End Using
        Dim docID As Integer = Document.InsertDocument(New Document(0, Seeded.Value.FolderID, "byregion.rpt", "HT Departments", "Pick list with an ampersand", "Crystal Report", "Tester", "tester@localhost", "", True, "admin", Now))
        ' This connection carries its connection string directly, so no odbc.ini entry is needed.
        Dim connectionID As Integer = DataConnection.InsertDatabaseConnection("HomeTestsDepartments", "", "", "", "DSN", "ConnectString", "Driver=SQLite3;Database=" & database, False, "", "")
        DynamicParameter.InsertDynamicParameter(New DynamicParameter(0, docID, connectionID, "Region", "SELECT Code AS ValueColumn, Name AS DescriptionColumn FROM Departments"))

        client.Get("/CRViewerPDF.aspx?DocID=" & docID & "&viewer=csv&paramType=RS")
        ' Both the option value and its text are encoded, with & becoming &amp;.
        Assert.Contains("<option  value=""R&amp;D"">Research &amp; Development</option>", client.Html)
    End Sub

End Class
