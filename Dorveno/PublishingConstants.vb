' Loads and saves four flags that say whether title, description, author and author contact are
' required when publishing. The constructor reads them from the PublishingConstants table, and
' UpdateDb writes all four back.
Imports System.Text
Imports FenreNix

Public Class PublishingConstants
    Public Property TitleIsRequired As Boolean
    Public Property DescriptionIsRequired As Boolean
    Public Property AuthorIsRequired As Boolean
    Public Property AuthorContactIsRequired As Boolean

    Public Sub New()
        Dim l_Reader As IDataReader
        l_Reader = GeneralSQL.GetDataReader("SELECT * FROM PublishingConstants")
        ' Only the first row is read; if the table has no rows, all four flags keep their default
        ' of False.
        If l_Reader.Read Then
            TitleIsRequired = CBool(l_Reader("RequireTitle"))
            DescriptionIsRequired = CBool(l_Reader("RequireDescription"))
            AuthorIsRequired = CBool(l_Reader("RequireAuthor"))
            AuthorContactIsRequired = CBool(l_Reader("RequireAuthorContact"))
        End If

        l_Reader.Close()


    End Sub

    Public Sub UpdateDb()
        Dim LSQL As New StringBuilder

        ' The UPDATE has no WHERE clause, so every row of the table receives the same four values.
        LSQL.Append("UPDATE PublishingConstants SET RequireTitle = ")
        LSQL.Append(DBColumnData.FormatBoolean(TitleIsRequired))
        LSQL.Append(", RequireDescription = ")
        LSQL.Append(DBColumnData.FormatBoolean(DescriptionIsRequired))
        LSQL.Append(", RequireAuthor = ")
        LSQL.Append(DBColumnData.FormatBoolean(AuthorIsRequired))
        LSQL.Append(", RequireAuthorContact = ")
        LSQL.Append(DBColumnData.FormatBoolean(AuthorContactIsRequired))
        LSQL.Append(" ")

        GeneralSQL.ExecuteNonQuery(LSQL.ToString)

    End Sub

End Class
