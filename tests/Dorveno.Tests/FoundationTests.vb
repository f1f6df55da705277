''' <summary>
''' Checks two basics: the crypto helper turns a password into non-empty ciphertext that differs
''' from the plain text and decrypts back to it, and the configured provider is the SQL Server one.
''' </summary>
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

End Class
