' Declares the server controls and per-request fields of the Home page, a partial class derived
' from RSBasePage whose other Partial declarations are merged with it at compile time. The
' controls fall into a search bar, a status area and a page control. That page control has a
' general content area with panels for home links, favorites, folder contents, document actions,
' schedules and maintenance, plus content areas hosting a Crystal Reports viewer, two DevExpress
' web document viewers, a spreadsheet and a rich-text editor. Each control field is Protected
' WithEvents, so the page can assign it from the markup element with the same ID and handlers can
' attach to it through Handles clauses.
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports FenreNix
Imports RSCommon

Partial Public Class Home
    Inherits RSBasePage

    ''' <summary>
    ''' The search text box and button sit inside a DevExpress callback panel, so a search can
    ''' refresh only that panel's content instead of posting back the whole page.
    ''' </summary>
    Protected WithEvents callbackPanel As Global.DevExpress.Web.ASPxCallbackPanel
    Protected WithEvents aspxtxtSearch As Global.DevExpress.Web.ASPxTextBox
    Protected WithEvents aspxbtnSearch As Global.DevExpress.Web.ASPxButton
    ''' <summary>
    ''' The UpdateProgress shows while an asynchronous postback runs, and the two labels carry
    ''' messages and a user number back to the rendered page.
    ''' </summary>
    Protected WithEvents UpdateProgress1 As Global.System.Web.UI.UpdateProgress
    Protected WithEvents lblMessages As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblUserID As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' ASPxPageControl1 owns the content controls declared below, each of which becomes one tab
    ''' page of that control.
    ''' </summary>
    Protected WithEvents ASPxPageControl1 As Global.DevExpress.Web.ASPxPageControl
    Protected WithEvents tabGeneral As Global.DevExpress.Web.ContentControl
    ''' <summary>
    ''' Each HtmlGenericControl here wraps one action, an image button paired with a hyperlink, so
    ''' code can show or hide the whole action by toggling a single element.
    ''' </summary>
    Protected WithEvents dorvenoHome As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents panelHome As Global.DevExpress.Web.ASPxRoundPanel
    Protected WithEvents lblHomeMessage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents EditRootFolder As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgbtnRootFolderEdit As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents linkRootFolderEdit As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents RSNewFolder As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgbtnFolder As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents linkFolder As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents RSNewDocument As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgbtnPublish As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents linkPublish As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents RSNewSchedule As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgbtnSchedule As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents linkSchedule As Global.System.Web.UI.WebControls.HyperLink
    ''' <summary>
    ''' The two repeaters render one item per record of whatever list is bound to them; an empty
    ''' list renders no items, leaving only the panel and its description label.
    ''' </summary>
    Protected WithEvents myDocuments As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents panelMyDocuments As Global.DevExpress.Web.ASPxRoundPanel
    Protected WithEvents lblMyDocumentsDesc As Global.System.Web.UI.WebControls.Label
    Protected WithEvents repeaterFavorites As Global.System.Web.UI.WebControls.Repeater
    ''' <summary>
    ''' In the folder panel, deletion uses a LinkButton and so raises a server postback, while edit,
    ''' new-folder, publish and schedule use HyperLinks, which only navigate.
    ''' </summary>
    Protected WithEvents folderHome As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents panelFolder As Global.DevExpress.Web.ASPxRoundPanel
    Protected WithEvents lblFolderDescription As Global.System.Web.UI.WebControls.Label
    Protected WithEvents repeaterFolderDocuments As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents EditFolder As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgbtnFolderEdit As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents linkFolderEdit As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents DeleteFolder As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgbtnFolderDelete As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents linkbtnFolderDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents NewFolder As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgbtnFolderNewFolder As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents linkFolderNewFolder As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents PublishDocument As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgbtnFolderPublish As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents linkFolderPublish As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents ScheduleDocument As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgbtnFolderSchedule As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents linkFolderSchedule As Global.System.Web.UI.WebControls.HyperLink
    ''' <summary>
    ''' Running a document likewise posts back through a LinkButton. The ddlViewer dropdown, wrapped
    ''' by crViewerOptions so it can be hidden as a unit, offers a choice of viewer.
    ''' </summary>
    Protected WithEvents documentActions As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents panelDocumentActions As Global.DevExpress.Web.ASPxRoundPanel
    Protected WithEvents imgbtnRunDoc As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkbtnRunDoc As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents runDocImg As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents runDoc As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgbtnAddFavorite As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents crViewerOptions As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ddlViewer As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Schedule and maintenance panels reuse the same pattern of a wrapper element around an image
    ''' button and a link.
    ''' </summary>
    Protected WithEvents documentSchedules As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents panelDocumentSchedule As Global.DevExpress.Web.ASPxRoundPanel
    Protected WithEvents lblSchedule As Global.System.Web.UI.WebControls.Label
    Protected WithEvents imgbtnDocumentSchedule As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents linkDocumentSchedule As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents documentMaintenance As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents panelDocumentMaintenance As Global.DevExpress.Web.ASPxRoundPanel
    Protected WithEvents imgbtnDocMaintPublish As Global.System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' This content area pairs CrystalReportViewer5 with refresh, export and close buttons. Its
    ''' HiddenField keeps its value in the form across postbacks, because the page object itself is
    ''' rebuilt on each request.
    ''' </summary>
    Protected WithEvents tabcontentReport5 As Global.DevExpress.Web.ContentControl
    Protected WithEvents aspxbtnReportRefresh5 As Global.DevExpress.Web.ASPxButton
    Protected WithEvents aspxbtnCustomExport5 As Global.DevExpress.Web.ASPxButton
    Protected WithEvents aspxbtnCloseReport5 As Global.DevExpress.Web.ASPxButton
    Protected WithEvents HideDocID5 As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents CrystalReportViewer5 As Global.CrystalDecisions.Web.CrystalReportViewer
    ''' <summary>
    ''' Both DevExpress report content areas follow the same layout: a close button, a HiddenField
    ''' (hideDocID6 or hideDocID7) that survives postbacks, and an ASPxWebDocumentViewer.
    ''' </summary>
    Protected WithEvents tabcontentRSReport1 As Global.DevExpress.Web.ContentControl
    Protected WithEvents aspxbtnCloseRSReport1 As Global.DevExpress.Web.ASPxButton
    Protected WithEvents hideDocID6 As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents webreportViewer1 As Global.DevExpress.XtraReports.Web.ASPxWebDocumentViewer
    Protected WithEvents tabcontentRSReport2 As Global.DevExpress.Web.ContentControl
    Protected WithEvents aspxbtnCloseRSReport2 As Global.DevExpress.Web.ASPxButton
    Protected WithEvents hideDocID7 As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents webreportViewer2 As Global.DevExpress.XtraReports.Web.ASPxWebDocumentViewer
    ''' <summary>
    ''' The spreadsheet and rich-text editor content areas each hold only a close button and the
    ''' editor control, with no HiddenField beside them.
    ''' </summary>
    Protected WithEvents tabcontentExcel1 As Global.DevExpress.Web.ContentControl
    Protected WithEvents aspxbtnCloseExcel1 As Global.DevExpress.Web.ASPxButton
    Protected WithEvents ASPxSpreadsheet1 As Global.DevExpress.Web.ASPxSpreadsheet.ASPxSpreadsheet
    Protected WithEvents tabcontentWord1 As Global.DevExpress.Web.ContentControl
    Protected WithEvents aspxbtnCloseWord As Global.DevExpress.Web.ASPxButton
    Protected WithEvents ASPxRichEdit1 As Global.DevExpress.Web.ASPxRichEdit.ASPxRichEdit

#Region "Private Objects"
    ''' <summary>
    ''' An Integer field, so it reads as 0 until code assigns it during the current request.
    ''' </summary>
    Private _UserID As Integer

    ''' <summary>
    ''' Five Crystal ReportDocument slots. Being instance fields of a Page, they are Nothing at the
    ''' start of every request and do not keep a loaded report between postbacks.
    ''' </summary>
    Private _crystalReport1 As CrystalDecisions.CrystalReports.Engine.ReportDocument
    Private _crystalReport2 As CrystalDecisions.CrystalReports.Engine.ReportDocument
    Private _crystalReport3 As CrystalDecisions.CrystalReports.Engine.ReportDocument
    Private _crystalReport4 As CrystalDecisions.CrystalReports.Engine.ReportDocument
    Private _crystalReport5 As CrystalDecisions.CrystalReports.Engine.ReportDocument

    ''' <summary>
    ''' Two DevExpress XtraReport slots, also Nothing on each new request until code creates or
    ''' loads a report into them.
    ''' </summary>
    Private _rsReport1 As DevExpress.XtraReports.UI.XtraReport
    Private _rsReport2 As DevExpress.XtraReports.UI.XtraReport
#End Region

End Class
