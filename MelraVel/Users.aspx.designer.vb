Option Strict On
Option Explicit On


Partial Public Class Users

    '''<summary>
    '''hideCurrentUserID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hideCurrentUserID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''dataUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dataUsers As Global.System.Web.UI.WebControls.ObjectDataSource

    '''<summary>
    '''gridUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gridUsers As Global.DevExpress.Web.ASPxGridView

    '''<summary>
    '''btnEditUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnEditUser As Global.DevExpress.Web.GridViewCommandColumnCustomButton

    '''<summary>
    '''btnCopy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCopy As Global.DevExpress.Web.GridViewCommandColumnCustomButton
End Class
