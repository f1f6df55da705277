Option Strict On
Option Explicit On

Partial Public Class EditScheduleGroup
    
    '''<summary>
    '''ASPxPageControl1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxPageControl1 As Global.DevExpress.Web.ASPxPageControl
    
    '''<summary>
    '''tabDocument control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tabDocument As Global.DevExpress.Web.ContentControl
    
    '''<summary>
    '''GroupIDRow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GroupIDRow As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''lblGroupID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblGroupID As Global.DevExpress.Web.ASPxLabel
    
    '''<summary>
    '''GroupDescriptionRow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GroupDescriptionRow As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''txtGroupDescription control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtGroupDescription As Global.DevExpress.Web.ASPxTextBox
    
    '''<summary>
    '''ASPxcboRoleList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxcboRoleList As Global.DevExpress.Web.ASPxComboBox
    
    '''<summary>
    '''ASPxchkUseEachUserInRole control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxchkUseEachUserInRole As Global.DevExpress.Web.ASPxCheckBox
    
    '''<summary>
    '''tabSchedule control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tabSchedule As Global.DevExpress.Web.ContentControl
    
    '''<summary>
    '''ASPxcboFrequency control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxcboFrequency As Global.DevExpress.Web.ASPxComboBox
    
    '''<summary>
    '''ctlMonthOptions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctlMonthOptions As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''rowDay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rowDay As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''ASPxrdoSpecificDay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxrdoSpecificDay As Global.DevExpress.Web.ASPxRadioButton
    
    '''<summary>
    '''ASPxcboDay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxcboDay As Global.DevExpress.Web.ASPxComboBox
    
    '''<summary>
    '''rowFirstLast control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rowFirstLast As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''ASPxrdoVariable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxrdoVariable As Global.DevExpress.Web.ASPxRadioButton
    
    '''<summary>
    '''ASPxcboVariableInterval control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxcboVariableInterval As Global.DevExpress.Web.ASPxComboBox
    
    '''<summary>
    '''ASPxcboVariableTarget control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxcboVariableTarget As Global.DevExpress.Web.ASPxComboBox
    
    '''<summary>
    '''DailyOptions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DailyOptions As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''ASPxchklstDaily control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxchklstDaily As Global.DevExpress.Web.ASPxCheckBoxList
    
    '''<summary>
    '''ASPxDateBegin control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxDateBegin As Global.DevExpress.Web.ASPxDateEdit
    
    '''<summary>
    '''ASPxcboHour control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxcboHour As Global.DevExpress.Web.ASPxComboBox
    
    '''<summary>
    '''ASPxcboMinute control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxcboMinute As Global.DevExpress.Web.ASPxComboBox
    
    '''<summary>
    '''ASPxcboAmPm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxcboAmPm As Global.DevExpress.Web.ASPxComboBox
    
    '''<summary>
    '''ASPxDateEnd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxDateEnd As Global.DevExpress.Web.ASPxDateEdit
    
    '''<summary>
    '''tabEmail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tabEmail As Global.DevExpress.Web.ContentControl
    
    '''<summary>
    '''ASPxrdoMerge control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxrdoMerge As Global.DevExpress.Web.ASPxRadioButtonList
    
    '''<summary>
    '''ASPxrdoEmailReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxrdoEmailReport As Global.DevExpress.Web.ASPxRadioButtonList
    
    '''<summary>
    '''ASPxtxtEmailFrom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxtxtEmailFrom As Global.DevExpress.Web.ASPxTextBox
    
    '''<summary>
    '''lblMailFromValidate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMailFromValidate As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''ASPxtxtSendMailTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxtxtSendMailTo As Global.DevExpress.Web.ASPxTextBox
    
    '''<summary>
    '''lblMailToValidate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMailToValidate As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''ASPxtxtMailSubject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxtxtMailSubject As Global.DevExpress.Web.ASPxTextBox
    
    '''<summary>
    '''lblMailSubjectValidate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMailSubjectValidate As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''ASPxHtmlMailBody control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxHtmlMailBody As Global.DevExpress.Web.ASPxHtmlEditor.ASPxHtmlEditor
    
    '''<summary>
    '''tanReports control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tanReports As Global.DevExpress.Web.ContentControl
    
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
    '''lblValidationSummary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblValidationSummary As Global.System.Web.UI.WebControls.Label
End Class
