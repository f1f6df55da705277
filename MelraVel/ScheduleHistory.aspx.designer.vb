Option Strict Off
Option Explicit On


Partial Public Class ScheduleHistory

    '''<summary>
    '''dataScheduleHistory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dataScheduleHistory As Global.System.Web.UI.WebControls.ObjectDataSource

    '''<summary>
    '''ctlFolder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctlFolder As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''ctlReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctlReport As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''gridHistory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gridHistory As Global.DevExpress.Web.ASPxGridView

    '''<summary>
    '''ASPxReturn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxReturn As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''ASPxDeleteRows control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxDeleteRows As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''ASPxDeleteAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxDeleteAll As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''ASPxCleanHistory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxCleanHistory As Global.DevExpress.Web.ASPxButton
End Class
