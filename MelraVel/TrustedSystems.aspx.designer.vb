Option Strict On
Option Explicit On


Partial Public Class TrustedSystems

    '''<summary>
    '''dataTrustedSystems control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dataTrustedSystems As Global.System.Web.UI.WebControls.ObjectDataSource

    '''<summary>
    '''dataTrustedUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dataTrustedUsers As Global.System.Web.UI.WebControls.ObjectDataSource

    '''<summary>
    '''dataUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dataUsers As Global.System.Web.UI.WebControls.ObjectDataSource

    '''<summary>
    '''grdTrustedSystems control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grdTrustedSystems As Global.DevExpress.Web.ASPxGridView
End Class
