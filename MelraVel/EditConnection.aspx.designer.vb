Option Strict On
Option Explicit On


Partial Public Class EditConnection

    '''<summary>
    '''pnlConnectionType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlConnectionType As Global.DevExpress.Web.ASPxPanel

    '''<summary>
    '''lblConnectionType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblConnectionType As Global.DevExpress.Web.ASPxLabel

    '''<summary>
    '''cboConnectionType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboConnectionType As Global.DevExpress.Web.ASPxComboBox

    '''<summary>
    '''pnlServerName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlServerName As Global.DevExpress.Web.ASPxPanel

    '''<summary>
    '''lblServerName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblServerName As Global.DevExpress.Web.ASPxLabel

    '''<summary>
    '''ASPxTxtServerName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxTxtServerName As Global.DevExpress.Web.ASPxTextBox

    '''<summary>
    '''pnlDatabaseName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlDatabaseName As Global.DevExpress.Web.ASPxPanel

    '''<summary>
    '''lblDatabaseName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDatabaseName As Global.DevExpress.Web.ASPxLabel

    '''<summary>
    '''ASPxTxtDatabaseName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxTxtDatabaseName As Global.DevExpress.Web.ASPxTextBox

    '''<summary>
    '''pnlDataSource control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlDataSource As Global.DevExpress.Web.ASPxPanel

    '''<summary>
    '''lblDataSource control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDataSource As Global.DevExpress.Web.ASPxLabel

    '''<summary>
    '''cboDataSource control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboDataSource As Global.DevExpress.Web.ASPxComboBox

    '''<summary>
    '''pnlUserID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlUserID As Global.DevExpress.Web.ASPxPanel

    '''<summary>
    '''lblUserID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblUserID As Global.DevExpress.Web.ASPxLabel

    '''<summary>
    '''ASPxTxtUserID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxTxtUserID As Global.DevExpress.Web.ASPxTextBox

    '''<summary>
    '''pnlPassword control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlPassword As Global.DevExpress.Web.ASPxPanel

    '''<summary>
    '''lblPassword control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPassword As Global.DevExpress.Web.ASPxLabel

    '''<summary>
    '''ASPxTxtPassword control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxTxtPassword As Global.DevExpress.Web.ASPxTextBox

    '''<summary>
    '''pnlConnectionString control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlConnectionString As Global.DevExpress.Web.ASPxPanel

    '''<summary>
    '''lblConnectionString control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblConnectionString As Global.DevExpress.Web.ASPxLabel

    '''<summary>
    '''ASPxTxtConnectionString control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxTxtConnectionString As Global.DevExpress.Web.ASPxTextBox

    '''<summary>
    '''pnlUseNewServer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlUseNewServer As Global.DevExpress.Web.ASPxPanel

    '''<summary>
    '''lblUseNewServer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblUseNewServer As Global.DevExpress.Web.ASPxLabel

    '''<summary>
    '''ASPxchkUseNewServer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxchkUseNewServer As Global.DevExpress.Web.ASPxCheckBox

    '''<summary>
    '''pnlNewServerName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlNewServerName As Global.DevExpress.Web.ASPxPanel

    '''<summary>
    '''lblNewServerName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNewServerName As Global.DevExpress.Web.ASPxLabel

    '''<summary>
    '''ASPxTxtNewServerName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxTxtNewServerName As Global.DevExpress.Web.ASPxTextBox

    '''<summary>
    '''pnlNewDatabaseName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlNewDatabaseName As Global.DevExpress.Web.ASPxPanel

    '''<summary>
    '''lblNewDatabaseName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNewDatabaseName As Global.DevExpress.Web.ASPxLabel

    '''<summary>
    '''ASPxTxtNewDatabaseName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxTxtNewDatabaseName As Global.DevExpress.Web.ASPxTextBox

    '''<summary>
    '''ASPxbtnOk control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxbtnOk As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''ASPxbtnCancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxbtnCancel As Global.DevExpress.Web.ASPxButton
End Class
