Option Strict On
Option Explicit On


Partial Public Class TrustedUsers

    '''<summary>
    '''ctlSystemName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctlSystemName As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''ctlUseReportingSystemId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctlUseReportingSystemId As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''grdTrustedUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grdTrustedUsers As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''ASPxBtnClose control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxBtnClose As Global.DevExpress.Web.ASPxButton
End Class
