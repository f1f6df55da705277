Partial Public Class EditRole

    '''<summary>
    '''lblTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ASPxPageControl1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxPageControl1 As Global.DevExpress.Web.ASPxPageControl

    '''<summary>
    '''tabGeneral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tabGeneral As Global.DevExpress.Web.ContentControl

    '''<summary>
    '''lblRoleID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblRoleID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ASPxtxtRole control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxtxtRole As Global.DevExpress.Web.ASPxTextBox

    '''<summary>
    '''ctlRoleRequired control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctlRoleRequired As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''ctlRoleIsUnique control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctlRoleIsUnique As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''ASPxmemoDescription control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxmemoDescription As Global.DevExpress.Web.ASPxMemo

    '''<summary>
    '''ASPxchkSuperUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxchkSuperUser As Global.DevExpress.Web.ASPxCheckBox

    '''<summary>
    '''ASPxchkAdmin control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxchkAdmin As Global.DevExpress.Web.ASPxCheckBox

    '''<summary>
    '''ASPxchkPublisher control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxchkPublisher As Global.DevExpress.Web.ASPxCheckBox

    '''<summary>
    '''ASPxchkScheduler control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxchkScheduler As Global.DevExpress.Web.ASPxCheckBox

    '''<summary>
    '''ASPxchkViewer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxchkViewer As Global.DevExpress.Web.ASPxCheckBox

    '''<summary>
    '''ContentControl1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ContentControl1 As Global.DevExpress.Web.ContentControl

    '''<summary>
    '''chkSelectChildNodes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkSelectChildNodes As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''RadTreeFolders control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RadTreeFolders As Global.Telerik.Web.UI.RadTreeView

    '''<summary>
    '''tabUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tabUsers As Global.DevExpress.Web.ContentControl

    '''<summary>
    '''lbAvailable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbAvailable As Global.DevExpress.Web.ASPxListBox

    '''<summary>
    '''btnMoveSelectedItemsToRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMoveSelectedItemsToRight As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''btnMoveAllItemsToRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMoveAllItemsToRight As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''btnMoveSelectedItemsToLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMoveSelectedItemsToLeft As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''btnMoveAllItemsToLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMoveAllItemsToLeft As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''lbChoosen control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbChoosen As Global.DevExpress.Web.ASPxListBox

    '''<summary>
    '''lbAssignedRolesAvailable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbAssignedRolesAvailable As Global.DevExpress.Web.ASPxListBox

    '''<summary>
    '''btnMoveAssignedRolesToRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMoveAssignedRolesToRight As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''btnMoveAllAssignedRolesToRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMoveAllAssignedRolesToRight As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''btnMoveAssignedRolesToLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMoveAssignedRolesToLeft As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''btnMoveAllAssignedRolesToLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMoveAllAssignedRolesToLeft As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''lbAssignedRolesSelected control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbAssignedRolesSelected As Global.DevExpress.Web.ASPxListBox

    '''<summary>
    '''lbAssignedUsersAvailable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbAssignedUsersAvailable As Global.DevExpress.Web.ASPxListBox

    '''<summary>
    '''btnMoveAssignedUsersToRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMoveAssignedUsersToRight As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''btnMoveAllAssignedUsersToRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMoveAllAssignedUsersToRight As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''btnMoveAssignedUsersToLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMoveAssignedUsersToLeft As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''btnMoveAllAssignedUsersToLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMoveAllAssignedUsersToLeft As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''lbAssignedUsersSelected control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbAssignedUsersSelected As Global.DevExpress.Web.ASPxListBox

    '''<summary>
    '''chklstAdminRibbonDisplay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chklstAdminRibbonDisplay As Global.DevExpress.Web.ASPxCheckBoxList

    '''<summary>
    '''ASPxbtnSave control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxbtnSave As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''ASPxbtnCancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxbtnCancel As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''ctlValidationSummary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctlValidationSummary As Global.System.Web.UI.WebControls.ValidationSummary
End Class
