Partial Public Class MoveDocument

  '''<summary>
  '''errorMessage control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Protected WithEvents errorMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''lblErrorMessage control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Protected WithEvents lblErrorMessage As Global.System.Web.UI.WebControls.Label

  '''<summary>
  '''lblDocName control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Protected WithEvents lblDocName As Global.System.Web.UI.WebControls.Label

  '''<summary>
  '''RadTreeFolders control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Protected WithEvents RadTreeFolders As Global.Telerik.Web.UI.RadTreeView

  '''<summary>
  '''btnSave control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button

  '''<summary>
  '''btnCancel control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button

  '''<summary>
  '''errorMessageBottom control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Protected WithEvents errorMessageBottom As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''lblErrorMessageBottom control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Protected WithEvents lblErrorMessageBottom As Global.System.Web.UI.WebControls.Label
End Class
