Option Strict On
Option Explicit On

Partial Public Class TraceLogs

    '''<summary>
    '''btnDeleteAllLogs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDeleteAllLogs As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''dataTraceLogs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dataTraceLogs As Global.System.Web.UI.WebControls.ObjectDataSource

    '''<summary>
    '''gridTraceLogs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gridTraceLogs As Global.DevExpress.Web.ASPxGridView
End Class
