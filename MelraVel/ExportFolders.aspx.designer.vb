Partial Public Class ExportFolders

    '''<summary>
    '''dataExportFolders control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dataExportFolders As Global.System.Web.UI.WebControls.ObjectDataSource

    '''<summary>
    '''grdExportFolders control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grdExportFolders As Global.DevExpress.Web.ASPxGridView
End Class
