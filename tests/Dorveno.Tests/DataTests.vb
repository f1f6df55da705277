Imports FenreNix
Imports JalnoNix

''' <summary>
''' Most tests create their own folders, users and roles under distinct names, so they need only the
''' seeded "admin" super user and the root folder.
''' </summary>
Public Class DataTests

    <Fact>
    Public Sub SeededAdministratorIsReadByLoginAndPassword()
        ' The lookup must match both login and password; a wrong password returns Nothing rather
        ' than throwing.
        Dim admin As User = User.GetUserByUserNameAndPassword("admin", "admin")
        Assert.NotNull(admin)
        Assert.True(admin.IsSuperUser)
        Assert.Null(User.GetUserByUserNameAndPassword("admin", "wrong"))
    End Sub

    <Fact>
    Public Sub InsertedFolderGetsItsNewIdAndDirectory()
        Dim admin As User = User.GetUserByUserName("admin")
        Dim rootID As Integer = DocumentFolder.GetRootFolderID()
        ' InsertIntoDB returns the new folder's key, which must be above the root's.
        Dim newID As Integer = DocumentFolder.InsertIntoDB("Sales", rootID, "Sales reports", admin)
        Assert.True(newID > rootID)
        Assert.Equal("Sales", DocumentFolder.GetFolderByFolderID(newID).FolderName)
        ' Inserting a folder also creates a directory named after it under BasePath\ReportFolders,
        ' so the database row and the disk layout are expected to match.
        Assert.True(IO.Directory.Exists(IO.Path.Combine(Configuration.ConfigurationManager.AppSettings("BasePath"), "ReportFolders", "Sales")))
    End Sub

    <Fact>
    Public Sub ParameterizedUpdateCountsItsRowsAndDataSetFills()
        Dim admin As User = User.GetUserByUserName("admin")
        ' UpdateUserLogonCount returns the number of rows it changed: 1 for an existing user and 0
        ' for an unknown ID, with no exception either way.
        Assert.Equal(1, User.UpdateUserLogonCount(admin.ID, 7))
        Assert.Equal(0, User.UpdateUserLogonCount(99999, 7))
        Assert.Equal(8, User.GetUserByID(admin.ID).LogonCount)  ' the provider stores the count plus one
        ' GetDataSet runs raw SQL and returns its results in Tables(0), so row 0 here is the
        ' operator with the lowest SortOrder.
        Dim ds As DataSet = GeneralSQL.GetDataSet("SELECT * FROM Operators ORDER BY SortOrder")   ' EditSchedule's operators
        Assert.Equal("=", ds.Tables(0).Rows(0)("Operator"))
    End Sub

    <Fact>
    Public Sub DeletedDocumentTakesItsOwnDynamicParametersOnly()
        Dim folderID As Integer = DocumentFolder.InsertIntoDB("Deletions", DocumentFolder.GetRootFolderID(), "", User.GetUserByUserName("admin"))
        ' A second document in the same folder receives parameters whose own IDs can equal the
        ' deleted document's ID.
        Dim other As New Document With {.FolderID = folderID, .FileName = "other.rpt", .Title = "Other", .ReportType = "Crystal Report"}
        other.ID = Document.InsertDocument(other)
        Dim doc As New Document With {.FolderID = folderID, .FileName = "gone.rpt", .Title = "Gone", .ReportType = "Crystal Report"}
        doc.ID = Document.InsertDocument(doc)
        IO.File.WriteAllText(doc.FilePath, "<report title=""Gone""/>")
        ' The document being deleted owns exactly one parameter, and the delete must remove it.
        DynamicParameter.InsertDynamicParameter(New DynamicParameter With {.ReportID = doc.ID, .ParameterName = "Region", .LookupSQL = "SELECT 1"})
        ' Parameters are numbered on their own, so one of another document's may carry the deleted document's ID.
        Do While DynamicParameter.InsertDynamicParameter(New DynamicParameter With {.ReportID = other.ID, .ParameterName = "P", .LookupSQL = "SELECT 1"}) < doc.ID
        Loop

        ' Example: if doc.ID is 5 and the Region parameter got ID 2, the loop inserts parameters
        ' 3, 4 and 5 for the other document and stops at 5, so parameter 5 is not the deleted
        ' document's own.
        doc.DeleteDocumentByDocID(doc.ID)

        ' Looking parameters up by ReportID confirms that the document's own parameter is gone.
        Assert.Empty(DynamicParameter.GetDynamicParametersByReportID(doc.ID))
        ' The other document's parameter numbered like doc.ID must survive, which fails if the
        ' delete matches parameter IDs against the document ID.
        Assert.NotNull(DynamicParameter.GetDynamicParameterByID(doc.ID))
    End Sub

    <Fact>
    Public Sub UsageListsOfAUserWithoutAdminRoleHoldEachRowOnce()
        Dim admin As User = User.GetUserByUserName("admin")   ' a super user, with no delegated administrator role
        Dim folderID As Integer = DocumentFolder.InsertIntoDB("UsageOnce", DocumentFolder.GetRootFolderID(), "", admin)
        Dim docID As Integer = Document.InsertDocument(New Document With {.FolderID = folderID, .FileName = "usage.rpt", .Title = "Usage", .ReportType = "Crystal Report"})
        ' One usage row is recorded, so both lists below must return exactly that row and never
        ' repeat it for this user.
        DocumentUsage.InsertDocumentUsage(docID, admin.ID, Now)

        Assert.Equal(1, DocumentUsage.GetLastRunList(docID, admin.ID).Tables(0).Rows.Count)
        Assert.Equal(1, DocumentUsage.GetDocumentUserList(docID, admin.ID).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub TopDocumentsCountEachRunOnceWhateverTheUsersRoles()
        Dim userID As Integer = User.InsertUser(New User With {.UserLogin = "dt_two_roles_top", .Password = "pw", .Active = True})
        Dim folderID As Integer = DocumentFolder.InsertIntoDB("DTTopTwoRoles", DocumentFolder.GetRootFolderID(), "", User.GetUserByUserName("admin"))
        Dim docID As Integer = Document.InsertDocument(New Document With {.FolderID = folderID, .FileName = "top.rpt", .Title = "Top", .ReportType = "Crystal Report"})
        ' Two roles, each granted on the same folder, give the user two routes to the document.
        For Each name As String In {"DT Top First", "DT Top Second"}
            Dim roleID As Integer = SecurityRole.InsertSecurityRole(name, "", False, False, False, False, 0)
            UserRoles.InsertUserRole(roleID, userID, 0, 0, "admin")
            FolderSecurity.InsertFolderSecurity(roleID, folderID)
        Next
        DocumentUsage.InsertDocumentUsage(docID, userID, Now)

        ' One run must produce one row with CountOfRunDate 1; two rows or a count of 2 would mean
        ' the run was counted once per role.
        Dim rows As DataRow() = DocumentUsage.GetTopDocuments(userID).Tables(0).Select("DocumentID = " & docID)
        Assert.Single(rows)
        Assert.Equal(1, CInt(rows(0)("CountOfRunDate")))
    End Sub

    <Fact>
    Public Sub AdministratorRoleGrantedOnTheFolderIsFoundAndARevokedPrivilegeIsNotKept()
        Dim userID As Integer = User.InsertUser(New User With {.UserLogin = "dt_folder_admin", .Password = "pw", .Active = True})
        Dim roleID As Integer = SecurityRole.InsertSecurityRole("DT Folder Admin", "", False, True, True, False, 0)
        UserRoles.InsertUserRole(roleID, userID, 0, 0, "admin")
        Dim folderID As Integer = DocumentFolder.InsertIntoDB("DTFolderAdmin", DocumentFolder.GetRootFolderID(), "", User.GetUserByUserName("admin"))
        FolderSecurity.InsertFolderSecurity(roleID, folderID)

        ' Single() throws unless exactly one admin role is found through the folder grant, and
        ' that role must be the one created here.
        Assert.Equal(roleID, SecurityRole.GetAdminRolesByFolder(userID, folderID).Single().ID)
        Assert.True(User.GetUserByID(userID).IsPublisher)

        ' Only the third Boolean changes, from True to False, and IsPublisher must then read False
        ' instead of keeping the earlier result.
        SecurityRole.UpdateSecurityRole(roleID, "DT Folder Admin", "", False, True, False, False, 0)
        Assert.False(User.GetUserByID(userID).IsPublisher)
    End Sub

    <Fact>
    Public Sub FolderMovedAndRenamedAtOnceIsMovedOnDisk()
        Dim admin As User = User.GetUserByUserName("admin")
        Dim rootID As Integer = DocumentFolder.GetRootFolderID()
        Dim movedID As Integer = DocumentFolder.InsertIntoDB("MoveMe", rootID, "", admin)
        Dim targetID As Integer = DocumentFolder.InsertIntoDB("MoveTarget", rootID, "", admin)

        ' The name and the parent change in one call, so both must reach the stored path and the
        ' disk.
        DocumentFolder.UpdateFolder(movedID, "MoveMeRenamed", targetID, "", "admin")

        Dim reportFolders As String = IO.Path.Combine(Configuration.ConfigurationManager.AppSettings("BasePath"), "ReportFolders")
        Assert.Equal("MoveTarget/MoveMeRenamed", DocumentFolder.GetFullFolderPath(movedID, False, "/"))
        ' The directory has to move under the new parent with the new name, and nothing may be
        ' left under the old name.
        Assert.True(IO.Directory.Exists(IO.Path.Combine(reportFolders, "MoveTarget", "MoveMeRenamed")))
        Assert.False(IO.Directory.Exists(IO.Path.Combine(reportFolders, "MoveMe")))
    End Sub

    <Fact>
    Public Sub OptionIsReadAndDeletedByItsID()
        Dim folderID As Integer = DocumentFolder.InsertIntoDB("DTOptionByID", DocumentFolder.GetRootFolderID(), "", User.GetUserByUserName("admin"))
        Dim docID As Integer = Document.InsertDocument(New Document With {.FolderID = folderID, .FileName = "byid.rpt", .Title = "By ID", .ReportType = "Crystal Report"})
        Dim optionID As Integer = DocumentOption.InsertDocumentOption(docID, "SendToFile", "out.pdf")

        ' The option is read back by its own ID; deleting by that ID must report True and leave
        ' the document with no options.
        Assert.Equal("out.pdf", DocumentOption.GetOptionByID(optionID).OptionValue)
        Assert.True(SiteProvider.GeneralData.DeleteReportOptionByID(optionID))
        Assert.Empty(SiteProvider.GeneralData.GetReportOptionsByReportID(docID))
    End Sub

    <Fact>
    Public Sub ConnectionListOfAUserWithoutRolesIsNotTheCachedFullList()
        DataConnection.InsertDatabaseConnection("DTCONNSRV", "Sales", "report", "secret", "SQLServer", "Standard", "", False, "", "")
        Dim userID As Integer = User.InsertUser(New User With {.UserLogin = "dt_no_connections", .Password = "pw", .Active = True})

        Assert.Contains(DataConnection.GetDatabaseConnections(0), Function(c) c.ServerName = "DTCONNSRV")
        ' A user with no roles must get an empty list, even though the full list was read for ID 0
        ' just before.
        Assert.Empty(DataConnection.GetDatabaseConnections(userID))
    End Sub

    <Fact>
    Public Sub OptionDeletedByDescriptionIsGoneFromTheCachedOptionList()
        Dim folderID As Integer = DocumentFolder.InsertIntoDB("DTOptions", DocumentFolder.GetRootFolderID(), "", User.GetUserByUserName("admin"))
        Dim docID As Integer = Document.InsertDocument(New Document With {.FolderID = folderID, .FileName = "options.rpt", .Title = "Options", .ReportType = "Crystal Report"})
        DocumentOption.InsertDocumentOption(docID, "CRViewerExport", "True")
        ' The option list is read once before the delete, so the read after it shows whether a
        ' stale list is served.
        Assert.Single(DocumentOption.GetOptionByReportID(docID))

        DocumentOption.DeleteDocumentOptionByReportIDAndDescription(docID, "CRViewerExport")

        Assert.Empty(DocumentOption.GetOptionByReportID(docID))
    End Sub

    <Fact>
    Public Sub SharedDocumentDeletedByItsIDIsGoneFromTheCachedFolderList()
        Dim folderID As Integer = DocumentFolder.InsertIntoDB("DTShared", DocumentFolder.GetRootFolderID(), "", User.GetUserByUserName("admin"))
        Dim docID As Integer = Document.InsertDocument(New Document With {.FolderID = folderID, .FileName = "shared.rpt", .Title = "Shared", .ReportType = "Crystal Report"})
        SharedDocument.InsertSharedDocument(docID, folderID, "admin", Now)
        ' Reading the folder's list before the delete means the empty result afterwards shows that
        ' the earlier list is not reused.
        Assert.Single(SharedDocument.GetSharedDocumentsByFolderID(folderID))

        SharedDocument.DeleteSharedDocumentByDocumentID(docID)

        Assert.Empty(SharedDocument.GetSharedDocumentsByFolderID(folderID))
    End Sub

    <Fact>
    Public Sub DeletedTrustedSystemNoLongerMapsItsCachedUsers()
        Dim admin As User = User.GetUserByUserName("admin")
        TrustedSystems.InsertTrustedSystem("DT Partner", "http://localhost/back")
        TrustedUsers.InsertTrustedUser("DT Partner", "ext1", admin.ID)
        Assert.NotNull(TrustedUsers.GetTrustedUserBySystemNameTrustedSystemUserID("DT Partner", "ext1"))

        ' Deleting the system must also stop its external user mapping from resolving, even though
        ' that mapping was looked up just before.
        TrustedSystems.DeleteTrustedSystemBySystemName("DT Partner")

        Assert.Null(TrustedUsers.GetTrustedUserBySystemNameTrustedSystemUserID("DT Partner", "ext1"))
    End Sub

End Class
