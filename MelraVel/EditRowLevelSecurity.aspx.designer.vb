Option Strict On
Option Explicit On

Partial Public Class EditRowLevelSecurity

    '''<summary>
    '''dataRowSecurity control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dataRowSecurity As Global.System.Web.UI.WebControls.ObjectDataSource

    '''<summary>
    '''dataRoles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dataRoles As Global.System.Web.UI.WebControls.ObjectDataSource

    '''<summary>
    '''ddlRoleList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlRoleList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlFolderList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlFolderList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtDatabaseTable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDatabaseTable As Global.DevExpress.Web.ASPxTextBox

    '''<summary>
    '''txtDatabaseColumn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDatabaseColumn As Global.DevExpress.Web.ASPxTextBox

    '''<summary>
    '''ddlOperator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlOperator As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''optUserEntered control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents optUserEntered As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''optUserID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents optUserID As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''txtSelectionValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSelectionValue As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''rfvSelectionValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvSelectionValue As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''ddlUserID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlUserID As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''dxbtnSave control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dxbtnSave As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''dxbtnCancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dxbtnCancel As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''ASPxValidationSummary1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxValidationSummary1 As Global.DevExpress.Web.ASPxValidationSummary
End Class
