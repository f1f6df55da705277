Option Strict On
Option Explicit On


Partial Public Class Home
    Inherits RSBasePage

    '''<summary>
    '''linkDocumentPublish control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents linkDocumentPublish As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''imgbtnEdit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgbtnEdit As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''linkEdit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents linkEdit As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''imgbtnDesign control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgbtnDesign As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''linkDesign control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents linkDesign As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''imgbtnMove control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgbtnMove As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''linkMove control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents linkMove As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''imgbtnDeleteDoc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgbtnDeleteDoc As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''linkbtnDeleteDoc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents linkbtnDeleteDoc As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''documentMetrics control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents documentMetrics As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''panelDocumentMetrics control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents panelDocumentMetrics As Global.DevExpress.Web.ASPxRoundPanel

    '''<summary>
    '''lblDescription control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDescription As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''documentSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents documentSearch As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ASPxRoundPanel2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxRoundPanel2 As Global.DevExpress.Web.ASPxRoundPanel

    '''<summary>
    '''repeaterSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents repeaterSearch As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''ASPxRoundPanel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ASPxRoundPanel1 As Global.DevExpress.Web.ASPxRoundPanel

    '''<summary>
    '''RadTreeFolders control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RadTreeFolders As Global.Telerik.Web.UI.RadTreeView

    '''<summary>
    '''DocumentUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DocumentUser As Global.Telerik.Web.UI.RadTreeViewContextMenu

    '''<summary>
    '''Folder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Folder As Global.Telerik.Web.UI.RadTreeViewContextMenu

    '''<summary>
    '''DocumentScheduler control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DocumentScheduler As Global.Telerik.Web.UI.RadTreeViewContextMenu

    '''<summary>
    '''DocumentPublisher control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DocumentPublisher As Global.Telerik.Web.UI.RadTreeViewContextMenu

    '''<summary>
    '''DocumentPublisherScheduler control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DocumentPublisherScheduler As Global.Telerik.Web.UI.RadTreeViewContextMenu

    '''<summary>
    '''DocumentAdmin control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DocumentAdmin As Global.Telerik.Web.UI.RadTreeViewContextMenu

    '''<summary>
    '''tabcontentFavorites control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tabcontentFavorites As Global.DevExpress.Web.ContentControl

    '''<summary>
    '''FavoritesHome control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FavoritesHome As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MyFavoritesHome control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyFavoritesHome As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblFavoritesTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFavoritesTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblFavoritesDescription control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFavoritesDescription As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''repeaterFavoritesHome control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents repeaterFavoritesHome As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''tabcontentReport1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tabcontentReport1 As Global.DevExpress.Web.ContentControl

    '''<summary>
    '''report1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents report1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''aspxbtnReportRefresh1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents aspxbtnReportRefresh1 As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''aspxbtnCustomExport1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents aspxbtnCustomExport1 As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''aspxbtnCloseReport1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents aspxbtnCloseReport1 As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''hideDocID1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hideDocID1 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''CrystalReportViewer1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CrystalReportViewer1 As Global.CrystalDecisions.Web.CrystalReportViewer

    '''<summary>
    '''tabcontentReport2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tabcontentReport2 As Global.DevExpress.Web.ContentControl

    '''<summary>
    '''report2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents report2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''aspxbtnReportRefresh2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents aspxbtnReportRefresh2 As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''aspxbtnCustomExport2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents aspxbtnCustomExport2 As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''aspxbtnCloseReport2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents aspxbtnCloseReport2 As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''hideDocID2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hideDocID2 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''CrystalReportViewer2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CrystalReportViewer2 As Global.CrystalDecisions.Web.CrystalReportViewer

    '''<summary>
    '''tabcontentReport3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tabcontentReport3 As Global.DevExpress.Web.ContentControl

    '''<summary>
    '''aspxbtnReportRefresh3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents aspxbtnReportRefresh3 As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''aspxbtnCustomExport3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents aspxbtnCustomExport3 As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''aspxbtnCloseReport3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents aspxbtnCloseReport3 As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''HideDocID3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HideDocID3 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''CrystalReportViewer3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CrystalReportViewer3 As Global.CrystalDecisions.Web.CrystalReportViewer

    '''<summary>
    '''tabcontentReport4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tabcontentReport4 As Global.DevExpress.Web.ContentControl

    '''<summary>
    '''aspxbtnReportRefresh4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents aspxbtnReportRefresh4 As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''aspxbtnCustomExport4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents aspxbtnCustomExport4 As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''aspxbtnCloseReport4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents aspxbtnCloseReport4 As Global.DevExpress.Web.ASPxButton

    '''<summary>
    '''HideDocID4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HideDocID4 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''CrystalReportViewer4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CrystalReportViewer4 As Global.CrystalDecisions.Web.CrystalReportViewer

End Class
