Option Strict On
Option Explicit On


Partial Public Class ReportViewer

    '''<summary>
    '''webreportViewer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents webreportViewer As Global.DevExpress.XtraReports.Web.ASPxWebDocumentViewer
End Class
