Imports FenreNix
Imports JalnoNix

Public Class DataTests

    <Fact>
    Public Sub SeededAdministratorIsReadByLoginAndPassword()
        Dim admin As User = User.GetUserByUserNameAndPassword("admin", "admin")
        Assert.NotNull(admin)
        Assert.True(admin.IsAdministrator)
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
        Dim ds As DataSet = SiteProvider.GeneralData.GetDataSet("SELECT [User], LogonCount FROM Users WHERE UserID = " & admin.ID)
        Assert.Equal(8, CInt(ds.Tables(0).Rows(0)("LogonCount")))  ' the provider stores the count plus one
    End Sub

End Class
