Partial Public Class AdminDashboard
    
    '''<summary>
    '''gaugeReportsRun control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gaugeReportsRun As Global.DevExpress.Web.ASPxGauges.ASPxGaugeControl
    
    '''<summary>
    '''gaugeScheduledJobs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gaugeScheduledJobs As Global.DevExpress.Web.ASPxGauges.ASPxGaugeControl
    
    '''<summary>
    '''gridDocuments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gridDocuments As Global.DevExpress.Web.ASPxGridView
    
    '''<summary>
    '''btnEditDoc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnEditDoc As Global.DevExpress.Web.GridViewCommandColumnCustomButton
    
    '''<summary>
    '''btnGoTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnGoTo As Global.DevExpress.Web.GridViewCommandColumnCustomButton
    
    '''<summary>
    '''dataJobsRunToday control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dataJobsRunToday As Global.System.Web.UI.WebControls.ObjectDataSource
    
    '''<summary>
    '''ASPxGridView2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxGridView2 As Global.DevExpress.Web.ASPxGridView
    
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
    '''dataLoggedInUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dataLoggedInUsers As Global.System.Web.UI.WebControls.ObjectDataSource
    
    '''<summary>
    '''ASPxGridView1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxGridView1 As Global.DevExpress.Web.ASPxGridView
End Class
