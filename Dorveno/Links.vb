' Reads and edits rows of the Links table, each holding a hyperlink and its description under a
' LinkID. The property runs its query again on every access. The shared methods build update,
' delete and insert statements with single quotes doubled, then pass them to
' SQLHelper.ExecuteSQLCommand.
Imports System.Data.OleDb
Imports System.Text

Public Class Links

#Region " Member Variables "

    Private _dsLinks As DataSet

#End Region

    Public ReadOnly Property LinkDataSet() As DataSet
        Get
            ' Queries on every read; the field only holds the latest result and is not read
            ' anywhere else.
            _dsLinks = SQLHelper.GetDataset("SELECT LinkID, HyperLink, LinkDescription FROM Links")
            Return _dsLinks
        End Get
    End Property

#Region " Shared Functions "

    ''' <summary>
    ''' Stores the link exactly as passed; unlike InsertIntoDB, no scheme prefix is added here.
    ''' </summary>
    Public Shared Sub UpdateLink(ByVal LinkId As Integer, ByVal HyperLink As String, ByVal LinkDescription As String)
        'Update a row that contains links information
        Dim sb As New StringBuilder
        sb.Append("UPDATE Links SET HyperLink = '")
        sb.Append(Replace(HyperLink, "'", "''"))
        sb.Append("', LinkDescription = '")
        sb.Append(Replace(LinkDescription, "'", "''"))
        sb.Append("' WHERE LinkID = ")
        sb.Append(LinkId)

        SQLHelper.ExecuteSQLCommand(sb.ToString)
    End Sub

    Public Shared Sub DeleteFromDB(ByVal LinkId As Integer)
        'Delete the selected linked row 

        Dim sb As New StringBuilder
        sb.Append("DELETE FROM Links WHERE LinkID = ")
        sb.Append(LinkId)

        SQLHelper.ExecuteSQLCommand(sb.ToString)
    End Sub

    Public Shared Sub InsertIntoDB(ByVal HyperLink As String, ByVal LinkDescription As String)
        'Insert a new row into the database with the links information

        If Left$(HyperLink, 7) <> "http://" AndAlso Left$(HyperLink, 8) <> "https://" Then
            HyperLink = "http://" & HyperLink
        End If

        Dim sb As New StringBuilder
        sb.Append("INSERT INTO Links(HyperLink, LinkDescription) ")
        sb.Append("VALUES ('")
        sb.Append(Replace(HyperLink, "'", "''"))
        sb.Append("', '")
        sb.Append(Replace(LinkDescription, "'", "''"))
        sb.Append("')")

        SQLHelper.ExecuteSQLCommand(sb.ToString)
    End Sub

#End Region

End Class
