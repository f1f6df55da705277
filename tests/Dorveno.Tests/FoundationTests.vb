Imports System.Web

Public Class FoundationTests

    <Fact>
    Public Sub ConnectionPasswordsEncryptAndDecryptBack()
        Dim encrypted As String = Dorveno.Common.Crypto.EncryptData("s3cret")
        Assert.NotEqual("s3cret", encrypted)
        Assert.NotEqual("", encrypted)
        Assert.Equal("s3cret", Dorveno.Common.Crypto.DecryptData(encrypted))
    End Sub

    <Fact>
    Public Sub ConfiguredProviderTypeServesInstanceAndDatabaseType()
        Assert.IsType(Of JalnoNix.SqlClient.SQLProvider)(JalnoNix.SiteProvider.GeneralData)
        Assert.Equal("SQLServer", FenreNix.GeneralSQL.GetDatabaseType())
    End Sub

    <Fact>
    Public Sub PurgeCacheItemsRemovesOnlyThePrefix()
        FenreNix.BizObject.Cache.Insert("userRole_RoleID5", "a", Nothing, DateTime.UtcNow.AddMinutes(10), TimeSpan.Zero)
        FenreNix.BizObject.Cache.Insert("documentFolder_ID1", "b", Nothing, DateTime.UtcNow.AddMinutes(10), TimeSpan.Zero)
        FenreNix.BizObject.PurgeCacheItems("userRole_")
        Assert.Null(FenreNix.BizObject.Cache("userRole_RoleID5"))
        Assert.Equal("b", FenreNix.BizObject.Cache("documentFolder_ID1"))
    End Sub

End Class
