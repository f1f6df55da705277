Imports FenreNix
Imports JalnoNix

Public Class DataTests

    <Fact>
    Public Sub SeededAdministratorIsReadByLoginAndPassword()
        Dim admin As User = User.GetUserByUserNameAndPassword("admin", "admin")
        Assert.NotNull(admin)
        Assert.True(admin.IsSuperUser)
        Assert.Null(User.GetUserByUserNameAndPassword("admin", "wrong"))
    End Sub

    <Fact>
    Public Sub InsertedFolderGetsItsNewIdAndDirectory()
        Dim admin As User = User.GetUserByUserName("admin")
        Dim rootID As Integer = DocumentFolder.GetRootFolderID()
        Dim newID As Integer = DocumentFolder.InsertIntoDB("Sales", rootID, "Sales reports", admin)
        Assert.True(newID > rootID)
        Assert.Equal("Sales", DocumentFolder.GetFolderByFolderID(newID).FolderName)
        Assert.True(IO.Directory.Exists(IO.Path.Combine(Configuration.ConfigurationManager.AppSettings("BasePath"), "ReportFolders", "Sales")))
    End Sub

    <Fact>
    Public Sub ParameterizedUpdateCountsItsRowsAndDataSetFills()
        Dim admin As User = User.GetUserByUserName("admin")
        Assert.Equal(1, User.UpdateUserLogonCount(admin.ID, 7))
        Assert.Equal(0, User.UpdateUserLogonCount(99999, 7))
        Assert.Equal(8, User.GetUserByID(admin.ID).LogonCount)  ' the provider stores the count plus one
        Dim ds As DataSet = GeneralSQL.GetDataSet("SELECT * FROM Operators ORDER BY SortOrder")   ' EditSchedule's operators
        Assert.Equal("=", ds.Tables(0).Rows(0)("Operator"))
    End Sub

    <Fact>
    Public Sub DeletedDocumentTakesItsOwnDynamicParametersOnly()
        Dim folderID As Integer = DocumentFolder.InsertIntoDB("Deletions", DocumentFolder.GetRootFolderID(), "", User.GetUserByUserName("admin"))
        Dim other As New Document With {.FolderID = folderID, .FileName = "other.rpt", .Title = "Other", .ReportType = "Crystal Report"}
        other.ID = Document.InsertDocument(other)
        Dim doc As New Document With {.FolderID = folderID, .FileName = "gone.rpt", .Title = "Gone", .ReportType = "Crystal Report"}
        doc.ID = Document.InsertDocument(doc)
        IO.File.WriteAllText(doc.FilePath, "<report title=""Gone""/>")
        DynamicParameter.InsertDynamicParameter(New DynamicParameter With {.ReportID = doc.ID, .ParameterName = "Region", .LookupSQL = "SELECT 1"})
        ' Parameters are numbered on their own, so one of another document's may carry the deleted document's ID.
        Do While DynamicParameter.InsertDynamicParameter(New DynamicParameter With {.ReportID = other.ID, .ParameterName = "P", .LookupSQL = "SELECT 1"}) < doc.ID
        Loop

        doc.DeleteDocumentByDocID(doc.ID)

        Assert.Empty(DynamicParameter.GetDynamicParametersByReportID(doc.ID))
        Assert.NotNull(DynamicParameter.GetDynamicParameterByID(doc.ID))
    End Sub

End Class
