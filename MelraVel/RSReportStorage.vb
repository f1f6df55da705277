Imports DevExpress.XtraReports.Web.Extensions

''' <summary>
''' Report storage of the XtraReports viewer and designer: a report's URL is the ID of a published
''' document, and its layout is that document's .repx file under the report folders.
''' </summary>
Public Class RSReportStorage
    Inherits ReportStorageWebExtension

    ''' <summary>
    ''' The documents are read through the business objects, so the context is not kept.
    ''' </summary>
    Public Sub New(ByVal context As HttpContext)
    End Sub

    Private Shared Function GetDocument(ByVal url As String) As FenreNix.Document
        Dim docID As Integer
        If Not Integer.TryParse(url, docID) Then Return Nothing
        Return FenreNix.Document.GetDocumentByID(docID)
    End Function

    Public Overrides Function IsValidUrl(ByVal url As String) As Boolean
        Dim doc As FenreNix.Document = GetDocument(url)
        Return doc IsNot Nothing AndAlso IO.File.Exists(doc.FilePath)
    End Function

    Public Overrides Function GetData(ByVal url As String) As Byte()
        Return IO.File.ReadAllBytes(GetDocument(url).FilePath)
    End Function

End Class

''' <summary>
''' The same storage, registered without a context.
''' </summary>
Public Class RS24ReportStorage
    Inherits RSReportStorage

    Public Sub New()
        MyBase.New(HttpContext.Current)
    End Sub

End Class
