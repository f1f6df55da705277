Imports System.Data.OleDb
Imports System.Text
Imports System.Web

''' <summary>
''' One user's bookmark of one report. It links a DocumentFavorite row to a Reports row, and
''' GetFromDB copies in the report's folder, file, type, title and description so the href
''' properties can build links. The shared methods add and delete rows by key without needing an
''' instance.
''' </summary>
Public Class DocumentFavorite : Inherits RSComponentBase

#Region "Member Variables"

    Private _DocumentFavoriteID As Integer
    Private _DocumentID As Integer
    Private _UserID As Integer
    Private _FolderID As Integer
    Private _FileName As String
    ''' <summary>
    ''' Holds the Reports.ReportType text. Both href properties compare it with exact strings, so
    ''' any other value, including Nothing, renders no link.
    ''' </summary>
    Private _DocumentType As String
    Private _DocumentTitle As String
    Private _DocumentDescription As String

#End Region

#Region "Properties"

    Public Property DocumentFavoriteID() As Integer
        Set(value As Integer)
            _DocumentFavoriteID = value
        End Set
        Get
            Return _DocumentFavoriteID
        End Get
    End Property


    Public Property DocumentID() As Integer
        Set(value As Integer)
            _DocumentID = value
        End Set
        Get
            Return _DocumentID
        End Get
    End Property

    Public Property UserID() As Integer
        Set(value As Integer)
            _UserID = value
        End Set
        Get
            Return _UserID
        End Get
    End Property

    Public Property FolderID() As Integer
        Set(value As Integer)
            _FolderID = value
        End Set
        Get
            Return _FolderID
        End Get
    End Property

    Public Property FileName() As String
        Set(value As String)
            _FileName = value
        End Set
        Get
            Return _FileName
        End Get
    End Property

    Public Property DocumentType() As String
        Set(value As String)
            _DocumentType = value
        End Set
        Get
            Return _DocumentType
        End Get
    End Property

    Public Property DocumentTitle() As String
        Set(value As String)
            _DocumentTitle = value
        End Set
        Get
            Return _DocumentTitle
        End Get
    End Property


    Public Property DocumentDescription() As String
        Set(value As String)
            _DocumentDescription = value
        End Set
        Get
            Return _DocumentDescription
        End Get
    End Property


    ''' <summary>
    ''' Builds a run-button anchor whose target depends on DocumentType. A Crystal report goes to
    ''' the viewer page by DocumentID, an Office or Acrobat file links to its path under
    ''' ReportFolders, and a hyperlink uses FileName itself as the URL.
    ''' </summary>
    Public ReadOnly Property RunReportImageHref() As String
        Get
            Dim sHTML As New StringBuilder
            Dim sHref As String

            Select Case DocumentType
                Case "Crystal Report"
                    sHTML.Append("<a href=""")
                    sHTML.Append("CRViewer2.aspx?DocID=")
                    sHTML.Append(DocumentID)
                    sHTML.Append("""><img border=""0"" src=""Images/Run.gif"" class=""runButton""></a>")
                Case "Acrobat", "Excel", "Word", "PowerPoint"
                    ' Example: if GetFullFolderPath returns "Sales/East" and FileName is "q1.pdf",
                    ' the href becomes ReportFolders/Sales/East/q1.pdf before attribute encoding.
                    sHref = String.Format("ReportFolders/{0}/{1}", ReportFolder.GetFullFolderPath(FolderID, False, "/"), FileName)
                    sHTML.Append("<a href=""")
                    ' Attribute encoding keeps quotes and ampersands in folder or file names
                    ' inside the href value.
                    sHTML.Append(HttpUtility.HtmlAttributeEncode(sHref))
                    sHTML.Append(""" target=""_blank"">")
                    sHTML.Append("<img border=""0"" src=""Images/Run.gif"" class=""runButton""></a>")
                Case "Hyperlink"
                    sHTML.Append("<a href=""")
                    ' For Hyperlink documents FileName holds the full URL. EncodeHyperlink turns
                    ' script-scheme URLs into "#" before they reach the href.
                    sHTML.Append(EncodeHyperlink(FileName))
                    sHTML.Append(""" target=""_blank""><img border=""0"" src=""Images/Run.gif"" class=""runButton""></a>")
            End Select
            Return sHTML.ToString
        End Get
    End Property


    ''' <summary>
    ''' Has the same three branches and targets as RunReportImageHref, but the anchor text is the
    ''' HTML-encoded DocumentTitle instead of the image, so any markup in a title shows as plain
    ''' text.
    ''' </summary>
    Public ReadOnly Property TitleHref() As String
        Get
            Dim sHTML As New StringBuilder
            Dim sHref As String

            Select Case DocumentType
                Case "Crystal Report"
                    sHTML.Append("<a href=""")
                    sHTML.Append("CRViewer2.aspx?DocID=")
                    sHTML.Append(DocumentID)
                    sHTML.Append(""">")
                    sHTML.Append(HttpUtility.HtmlEncode(DocumentTitle))
                    sHTML.Append("</a>")
                Case "Acrobat", "Excel", "Word", "PowerPoint"
                    sHref = String.Format("ReportFolders/{0}/{1}", ReportFolder.GetFullFolderPath(FolderID, False, "/"), FileName)
                    sHTML.Append("<a href=""")
                    sHTML.Append(HttpUtility.HtmlAttributeEncode(sHref))
                    sHTML.Append(""" target=""_blank"">")
                    sHTML.Append(HttpUtility.HtmlEncode(DocumentTitle))
                    sHTML.Append("</a>")
                Case "Hyperlink"
                    sHTML.Append("<a href=""")
                    sHTML.Append(EncodeHyperlink(FileName))
                    sHTML.Append(""" target=""_blank"">")
                    sHTML.Append(HttpUtility.HtmlEncode(DocumentTitle))
                    sHTML.Append("</a>")
            End Select
            Return sHTML.ToString
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets every field through its property and, unlike GetFromDB, does not touch the database.
    ''' </summary>
    Public Sub New(ByVal documentFavoriteID As Integer, ByVal documentID As Integer, ByVal userID As Integer, ByVal folderID As Integer, _
                   ByVal fileName As String, ByVal documentType As String, ByVal documentTitle As String, ByVal documentDescription As String)
        Me.DocumentFavoriteID = documentFavoriteID
        Me.DocumentID = documentID
        Me.UserID = userID
        Me.FolderID = folderID
        Me.FileName = fileName
        Me.DocumentType = documentType
        Me.DocumentTitle = documentTitle
        Me.DocumentDescription = documentDescription
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Loads the favorite together with its report's columns by joining DocumentID to ReportID. If
    ''' no row matches, or the report row no longer exists, the reader yields nothing and the
    ''' properties keep their previous values.
    ''' </summary>
    Public Sub GetFromDB(ByVal documentFavoriteID As Integer)
        Dim sql As String
        Dim dr As OleDbDataReader

        sql = "SELECT DocumentFavorite.*, Reports.FolderID, Reports.FileName, Reports.Title, Reports.Description, Reports.ReportType " & _
              "FROM DocumentFavorite " & _
              "INNER JOIN Reports ON DocumentFavorite.DocumentID = Reports.ReportID " & _
              "WHERE documentFavoriteID = " & documentFavoriteID

        dr = SQLHelper.GetDataReader(sql)
        LoadFromDataReader(dr)
        ' The reader is closed here, after loading, because LoadFromDataReader does not close it.
        dr.Close()

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Trims the URL and removes tabs, carriage returns and line feeds before parsing, so a scheme
    ''' split by those characters is still recognised. For example, " JavaScript:x" parses with
    ''' scheme javascript and gives "#". The check uses the cleaned text, but the returned value
    ''' encodes the original url. Relative URLs fail the absolute parse and are encoded as given.
    ''' </summary>
    Private Shared Function EncodeHyperlink(ByVal url As String) As String
        If url Is Nothing Then Return ""
        Dim target As Uri = Nothing
        Dim normalized As String = url.Trim().Replace(vbTab, "").Replace(vbCr, "").Replace(vbLf, "")
        If Uri.TryCreate(normalized, UriKind.Absolute, target) AndAlso _
           (String.Equals(target.Scheme, "javascript", StringComparison.OrdinalIgnoreCase) OrElse _
            String.Equals(target.Scheme, "vbscript", StringComparison.OrdinalIgnoreCase)) Then
            Return "#"
        End If
        Return HttpUtility.HtmlAttributeEncode(url)
    End Function

    Private Sub LoadFromDataReader(ByVal DataReader As OleDbDataReader)
        ' Each row read overwrites all the properties, so with several rows the last one's values
        ' remain.
        While DataReader.Read
            DocumentFavoriteID = CInt(DataReader.Item("DocumentFavoriteID"))
            DocumentID = CInt(DataReader.Item("DocumentID"))
            UserID = CInt(DataReader.Item("UserID"))
            FolderID = CInt(DataReader.Item("FolderID"))
            FileName = DataReader.Item("FileName").ToString
            DocumentType = DataReader.Item("ReportType").ToString
            DocumentTitle = DataReader.Item("Title").ToString
            ' Description may be DBNull and then maps to "". The ID columns go through CInt, which
            ' throws on DBNull. The text columns use ToString, which gives "" for DBNull.
            DocumentDescription = CStr(IIf(IsDBNull(DataReader.Item("Description")), "", DataReader.Item("Description").ToString))
        End While
    End Sub

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Adds a favorite only when the user has none for that document, so calling it again leaves a
    ''' single row. The existence check and the insert are separate statements.
    ''' </summary>
    Public Shared Sub InsertIntoDB(ByVal documentID As Integer, ByVal userID As Integer)
        Dim sql As String
        Dim dr As OleDbDataReader

        sql = "SELECT * FROM DocumentFavorite " & _
              "WHERE DocumentID = " & documentID.ToString & _
              " AND UserID = " & userID.ToString

        dr = SQLHelper.GetDataReader(sql)
        Dim exists As Boolean
        ' The reader is closed in Finally even if HasRows throws, so no reader is open when the
        ' insert runs.
        Try
            exists = dr.HasRows
        Finally
            dr.Close()
        End Try

        If exists = False Then
            ' Only DocumentID and UserID are written. No DocumentFavoriteID value is supplied.
            Dim insertsql As String = "INSERT INTO DocumentFavorite(DocumentID, UserID) VALUES (" & documentID & ", " & userID & ")"
            SQLHelper.ExecuteSQLCommand(insertsql)
        End If

    End Sub

    Public Shared Sub DeleteFromDB(ByVal documentFavoriteID As Integer)
        Dim sql As String

        sql = "DELETE FROM DocumentFavorite " & _
              "WHERE DocumentFavoriteID = " & documentFavoriteID
        SQLHelper.ExecuteSQLCommand(sql)
    End Sub

    ''' <summary>
    ''' Removes every favorite of one user, across all documents.
    ''' </summary>
    Public Shared Sub DeleteFromDBByUserID(ByVal userID As Integer)
        Dim sql As String

        sql = "DELETE FROM DocumentFavorite " & _
              "WHERE UserID = " & userID
        SQLHelper.ExecuteSQLCommand(sql)
    End Sub

    ''' <summary>
    ''' Removes the favorites of every user that point to one document.
    ''' </summary>
    Public Shared Sub DeleteFromDBByDocumentID(ByVal documentID As Integer)
        Dim sql As String

        sql = "DELETE FROM DocumentFavorite " & _
              "WHERE documentID = " & documentID
        SQLHelper.ExecuteSQLCommand(sql)
    End Sub

#End Region

End Class
