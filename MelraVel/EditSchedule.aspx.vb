Imports System.Data
Imports DevExpress.Web
Imports System.Web.UI

Imports DevExpress.XtraReports.UI

Partial Public Class EditSchedule
	Inherits System.Web.UI.Page

	''' <summary>
	''' ASP.NET fills each of these fields from the server control in the page markup with the same
	''' ID. The markup's page class derives from this one, so the fields must stay Protected or
	''' wider. A field renamed without its control ID, or given a type the control cannot be
	''' assigned to, stays Nothing or fails when the page is built.
	''' </summary>
	Protected WithEvents lblScheduleName As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblValidationSummaryTop As Global.System.Web.UI.WebControls.Label
	''' <summary>
	''' The DevExpress page control holds the tabs below. Each ContentControl field is the body of
	''' one tab, and the fields after it up to the next tab are declared in that tab's order.
	''' </summary>
	Protected WithEvents ASPxPageControl1 As Global.DevExpress.Web.ASPxPageControl
	''' <summary>
	''' Controls placed directly in a tab's ContentControl are not inside a template, so each gets a
	''' page field and exists on the server on every request, whichever tab is active.
	''' </summary>
	Protected WithEvents tabDocument As Global.DevExpress.Web.ContentControl
	''' <summary>
	''' HtmlTableRow fields are set only for rows marked runat="server". A row whose Visible is
	''' False is left out of the rendered HTML entirely rather than hidden in the browser.
	''' </summary>
	Protected WithEvents NotSupportedRow As Global.System.Web.UI.HtmlControls.HtmlTableRow
	''' <summary>
	''' lblJobID sits inside JobIDRow, so making the row invisible also keeps the label's text out
	''' of the page, even if code still assigns it.
	''' </summary>
	Protected WithEvents JobIDRow As Global.System.Web.UI.HtmlControls.HtmlTableRow
	Protected WithEvents lblJobID As Global.System.Web.UI.WebControls.Label
	Protected WithEvents JobDescriptionRow As Global.System.Web.UI.HtmlControls.HtmlTableRow
	Protected WithEvents txtJobDescription As Global.System.Web.UI.WebControls.TextBox
	''' <summary>
	''' A RequiredFieldValidator trims the input before comparing it with its InitialValue, so a
	''' description of only spaces fails. The check only blocks saving if server code reads
	''' Page.IsValid, or the posting control causes validation.
	''' </summary>
	Protected WithEvents ctlValidateJobDesc As Global.System.Web.UI.WebControls.RequiredFieldValidator
	Protected WithEvents OutputFormatRow As Global.System.Web.UI.HtmlControls.HtmlTableRow
	''' <summary>
	''' ASPxComboBox.Value is an Object and is Nothing when no item is selected, so it must be
	''' tested before being converted to an output type.
	''' </summary>
	Protected WithEvents cboOutputType As Global.DevExpress.Web.ASPxComboBox
	''' <summary>
	''' Setting this panel, pnlCSV or pnlPDF invisible on the server drops its child controls from
	''' the output. Those children keep their view state, but they post no new values while hidden.
	''' </summary>
	Protected WithEvents pnlExcel As Global.DevExpress.Web.ASPxPanel
	Protected WithEvents lblExcelTitle As Global.DevExpress.Web.ASPxLabel
	Protected WithEvents chkUseExcelExportOptions As Global.DevExpress.Web.ASPxCheckBox
	''' <summary>
	''' optColumnWidthObject and optConstantColumnWidth are separate DevExpress radio buttons. Both
	''' Checked values are read on the server, and txtConstantColumnWidth holds text that needs
	''' parsing before it can be used as a width.
	''' </summary>
	Protected WithEvents optColumnWidthObject As Global.DevExpress.Web.ASPxRadioButton
	Protected WithEvents ASPxcboExcelAreaType As Global.DevExpress.Web.ASPxComboBox
	Protected WithEvents optConstantColumnWidth As Global.DevExpress.Web.ASPxRadioButton
	Protected WithEvents txtConstantColumnWidth As Global.DevExpress.Web.ASPxTextBox
	Protected WithEvents chkExportObjectFormatting As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents chkMaintainColumnAlignment As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents chkExportImages As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents chkExportPageHeaderFooter As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents chkUseWorksheetFunctions As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents chkSimplifyPageHeaders As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents chkMaintainRelativeObjectPosition As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents chkShowGroupOutlines As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents pnlCSV As Global.DevExpress.Web.ASPxPanel
	Protected WithEvents lblCSVTitle As Global.DevExpress.Web.ASPxLabel
	Protected WithEvents chkUseCSVExportOptions As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents lblDelimiter As Global.DevExpress.Web.ASPxLabel
	''' <summary>
	''' txtDelimiter and txtSeparator return plain strings from Text. Whatever length the user
	''' types, including several characters, reaches the server unchanged.
	''' </summary>
	Protected WithEvents txtDelimiter As Global.DevExpress.Web.ASPxTextBox
	Protected WithEvents lblSeparator As Global.DevExpress.Web.ASPxLabel
	Protected WithEvents txtSeparator As Global.DevExpress.Web.ASPxTextBox
	Protected WithEvents lblMode As Global.DevExpress.Web.ASPxLabel
	Protected WithEvents cboMode As Global.DevExpress.Web.ASPxComboBox
	''' <summary>
	''' Each CSV export choice has an export radio button, an isolate check box and a do-not-export
	''' radio button, here for the report and below for the group. The isolate check box is a
	''' separate control whose value is posted whichever radio button is checked.
	''' </summary>
	Protected WithEvents radioCSVReportExport As Global.DevExpress.Web.ASPxRadioButton
	Protected WithEvents chkCSVReportIsolate As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents radioCSVReportDoNotExport As Global.DevExpress.Web.ASPxRadioButton
	Protected WithEvents radioCSVGroupExport As Global.DevExpress.Web.ASPxRadioButton
	Protected WithEvents chkCSVGroupIsolate As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents radioCSVGroupDoNotExport As Global.DevExpress.Web.ASPxRadioButton
	Protected WithEvents pnlPDF As Global.DevExpress.Web.ASPxPanel
	Protected WithEvents lblPDFTitle As Global.DevExpress.Web.ASPxLabel
	Protected WithEvents chkUsePDFExportOptions As Global.DevExpress.Web.ASPxCheckBox
	''' <summary>
	''' When radioPDFPageRangeFromTo is checked, the From and To text boxes hold text, not numbers.
	''' A blank or non-numeric value stays a string until code converts it.
	''' </summary>
	Protected WithEvents radioPDFPageRangeAll As Global.DevExpress.Web.ASPxRadioButton
	Protected WithEvents radioPDFPageRangeFromTo As Global.DevExpress.Web.ASPxRadioButton
	Protected WithEvents ASPxtxtPDFPageRangeFrom As Global.DevExpress.Web.ASPxTextBox
	Protected WithEvents ASPxtxtPDFPageRangeTo As Global.DevExpress.Web.ASPxTextBox
	Protected WithEvents ASPxchkPDFCreateBookmarks As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents DisableLiveDataRow As Global.System.Web.UI.HtmlControls.HtmlTableRow
	''' <summary>
	''' The two live-data options are separate Web Forms RadioButton controls. They are exclusive in
	''' the browser only when the markup gives them the same GroupName, so both Checked values can
	''' be read on the server.
	''' </summary>
	Protected WithEvents optLiveDataYes As Global.System.Web.UI.WebControls.RadioButton
	Protected WithEvents optLiveDataNo As Global.System.Web.UI.WebControls.RadioButton
	Protected WithEvents chkSaveOutput As Global.DevExpress.Web.ASPxCheckBox
	''' <summary>
	''' ASPxRadioButtonList reports its choice through SelectedIndex and Value. SelectedIndex is -1
	''' while no item is selected.
	''' </summary>
	Protected WithEvents radioSaveOutput As Global.DevExpress.Web.ASPxRadioButtonList
	Protected WithEvents rowActive As Global.System.Web.UI.HtmlControls.HtmlTableRow
	''' <summary>
	''' chkActive is a standard Web Forms CheckBox. An unchecked box posts nothing, and ASP.NET
	''' reads that absence as Checked = False on postback.
	''' </summary>
	Protected WithEvents chkActive As Global.System.Web.UI.WebControls.CheckBox
	Protected WithEvents lblLastExecution As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblCreated As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblModified As Global.System.Web.UI.WebControls.Label
	Protected WithEvents tabFolder As Global.DevExpress.Web.ContentControl
	Protected WithEvents RoleListRow As Global.System.Web.UI.HtmlControls.HtmlTableRow
	''' <summary>
	''' Setting SelectedValue on a DropDownList to a value missing from its Items raises an
	''' exception when the list is data-bound or rendered. Stored role names therefore have to match
	''' an existing item.
	''' </summary>
	Protected WithEvents ddlRoleList As Global.System.Web.UI.WebControls.DropDownList
	Protected WithEvents chkUseEachUserInRole As Global.System.Web.UI.WebControls.CheckBox
	''' <summary>
	''' An HtmlTableCell field lets server code change this cell's visibility or attributes as a
	''' whole, separate from the ReportParameters control that it may contain.
	''' </summary>
	Protected WithEvents cellReportParameters As Global.System.Web.UI.HtmlControls.HtmlTableCell
	''' <summary>
	''' Global.MelraVel resolves from the root namespace, not relative to the enclosing MelraVel
	''' namespace. Moving ReportParameters to another namespace means changing this path.
	''' </summary>
	Protected WithEvents ctlParameters As Global.MelraVel.ReportParameters
	''' <summary>
	''' RadTreeView keeps its node state between postbacks. The node that is selected or checked on
	''' postback comes from the browser's submitted state, not from the tree as it was first built.
	''' </summary>
	Protected WithEvents RadTreeFolders As Global.Telerik.Web.UI.RadTreeView
	Protected WithEvents tabOutputFileName As Global.DevExpress.Web.ContentControl
	Protected WithEvents txtOutputFileName As Global.DevExpress.Web.ASPxTextBox
	Protected WithEvents cboDatePart As Global.DevExpress.Web.ASPxComboBox
	''' <summary>
	''' ASPxSpinEdit exposes a Decimal Number, while its Object Value can be Nothing when the editor
	''' is empty. An offset paired with cboDatePart is usually read from Number.
	''' </summary>
	Protected WithEvents spinDateOffset As Global.DevExpress.Web.ASPxSpinEdit
	Protected WithEvents tabExternalParams As Global.DevExpress.Web.ContentControl
	Protected WithEvents chkExternalParamEnabled As Global.System.Web.UI.WebControls.CheckBox
	Protected WithEvents ddlExternalParamConnection As Global.System.Web.UI.WebControls.DropDownList
	Protected WithEvents txtExternalParamSQL As Global.System.Web.UI.WebControls.TextBox
	''' <summary>
	''' A LinkButton posts back through a script call, so btnTestParams does nothing in a browser
	''' with scripting turned off, unlike a regular Button.
	''' </summary>
	Protected WithEvents btnTestParams As Global.System.Web.UI.WebControls.LinkButton
	Protected WithEvents ddlTestParams As Global.System.Web.UI.WebControls.DropDownList
	''' <summary>
	''' HtmlGenericControl renders whatever tag the markup gives it. Text put in InnerText is
	''' HTML-encoded, while InnerHtml is written as is.
	''' </summary>
	Protected WithEvents ctlTestError As Global.System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents txtExternalParam1 As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents txtExternalParam2 As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents txtExternalParam3 As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents txtExternalParamEmail As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents txtExternalParamStaticEmail As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents tabSchedule As Global.DevExpress.Web.ContentControl
	Protected WithEvents ASPxcboFrequency As Global.DevExpress.Web.ASPxComboBox
	''' <summary>
	''' ctlMonthOptions, DailyOptions, WeeklyOptions, HourlyOptions and MinuteOptions are plain HTML
	''' containers. Showing only the one that fits ASPxcboFrequency means setting Visible on the
	''' server or a style attribute for the browser.
	''' </summary>
	Protected WithEvents ctlMonthOptions As Global.System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents rowDay As Global.System.Web.UI.HtmlControls.HtmlTableRow
	Protected WithEvents ASPxrdoSpecificDay As Global.DevExpress.Web.ASPxRadioButton
	Protected WithEvents ASPxcboDay As Global.DevExpress.Web.ASPxComboBox
	Protected WithEvents rowFirstLast As Global.System.Web.UI.HtmlControls.HtmlTableRow
	Protected WithEvents ASPxrdoVariable As Global.DevExpress.Web.ASPxRadioButton
	Protected WithEvents ASPxcboVariableInterval As Global.DevExpress.Web.ASPxComboBox
	Protected WithEvents ASPxcboVariableTarget As Global.DevExpress.Web.ASPxComboBox
	Protected WithEvents DailyOptions As Global.System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents ASPxchklstDaily As Global.DevExpress.Web.ASPxCheckBoxList
	Protected WithEvents WeeklyOptions As Global.System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents ASPxspinWeeklyRecurrence As Global.DevExpress.Web.ASPxSpinEdit
	Protected WithEvents HourlyOptions As Global.System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents ASPxcboHourlyInterval As Global.DevExpress.Web.ASPxComboBox
	Protected WithEvents ASPxchkUseCustomHours As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents ASPxcboHourlyStartTime As Global.DevExpress.Web.ASPxComboBox
	Protected WithEvents ASPxcboHourlyEndTime As Global.DevExpress.Web.ASPxComboBox
	Protected WithEvents MinuteOptions As Global.System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents ASPxcboMinuteInterval As Global.DevExpress.Web.ASPxComboBox
	''' <summary>
	''' ASPxDateEdit.Value is Nothing when no date is picked, and the Date property then returns
	''' DateTime.MinValue. An open-ended ASPxDateEnd has to be told apart by testing one of these.
	''' </summary>
	Protected WithEvents ASPxDateBegin As Global.DevExpress.Web.ASPxDateEdit
	''' <summary>
	''' The start time of day is split across three DropDownLists for hour, minute and AM/PM. For
	''' example, hour 12 with PM is noon, so all three values are needed to build one time.
	''' </summary>
	Protected WithEvents ddlHour As Global.System.Web.UI.WebControls.DropDownList
	Protected WithEvents ddlMinute As Global.System.Web.UI.WebControls.DropDownList
	Protected WithEvents ddlAmPm As Global.System.Web.UI.WebControls.DropDownList
	Protected WithEvents ASPxDateEnd As Global.DevExpress.Web.ASPxDateEdit
	Protected WithEvents txtScheduleHistoryDuration As Global.System.Web.UI.WebControls.TextBox
	''' <summary>
	''' A RangeValidator passes an empty box, so a blank history duration is accepted unless a
	''' RequiredFieldValidator also covers txtScheduleHistoryDuration.
	''' </summary>
	Protected WithEvents valScheduleHistoryDuration As Global.System.Web.UI.WebControls.RangeValidator
	Protected WithEvents ddlScheduleHistoryType As Global.System.Web.UI.WebControls.DropDownList
	''' <summary>
	''' A Web Forms Button has CausesValidation set to True unless the markup says otherwise, so
	''' clicking btnCleanHistory runs the page's validators first.
	''' </summary>
	Protected WithEvents btnCleanHistory As Global.System.Web.UI.WebControls.Button
	Protected WithEvents tabEmail As Global.DevExpress.Web.ContentControl
	Protected WithEvents optIsEmailReport As Global.System.Web.UI.WebControls.RadioButtonList
	Protected WithEvents txtMailFrom As Global.System.Web.UI.WebControls.TextBox
	''' <summary>
	''' lblMailFromValidate, lblMailToValidate and lblMailSubjectValidate are Labels, not
	''' validators. Messages shown in them do not change Page.IsValid and do not appear in
	''' ValidationSummary1.
	''' </summary>
	Protected WithEvents lblMailFromValidate As Global.System.Web.UI.WebControls.Label
	Protected WithEvents txtSendMailTo As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents lblMailToValidate As Global.System.Web.UI.WebControls.Label
	Protected WithEvents panelEmailOptions As Global.DevExpress.Web.ASPxRoundPanel
	Protected WithEvents ASPxchkUseRoleForEmail As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents ASPxcboEmailRoles As Global.DevExpress.Web.ASPxComboBox
	Protected WithEvents ASPxchkEnableExternalEmail As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents ASPxcboEmailDataConnection As Global.DevExpress.Web.ASPxComboBox
	Protected WithEvents ASPxmemoEmailSQL As Global.DevExpress.Web.ASPxMemo
	Protected WithEvents ASPxbtnEmailTest As Global.DevExpress.Web.ASPxButton
	Protected WithEvents ASPxcboEmailTest As Global.DevExpress.Web.ASPxComboBox
	Protected WithEvents ctlEmailTestMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents txtMailSubject As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents lblMailSubjectValidate As Global.System.Web.UI.WebControls.Label
	''' <summary>
	''' ASPxHtmlEditor returns the email body as markup through its Html property, not as plain
	''' text.
	''' </summary>
	Protected WithEvents ASPxHtmlMail As Global.DevExpress.Web.ASPxHtmlEditor.ASPxHtmlEditor
	Protected WithEvents ddlEmailOneAtATime As Global.System.Web.UI.WebControls.DropDownList
	''' <summary>
	''' Each CheckBox here is paired with the TextBox that follows it. The text is posted whether or
	''' not the box is checked, so code has to read both.
	''' </summary>
	Protected WithEvents chkUnsubscribe As Global.System.Web.UI.WebControls.CheckBox
	Protected WithEvents txtUnsubscribe As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents chkRunReport As Global.System.Web.UI.WebControls.CheckBox
	Protected WithEvents txtRunReport As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents chkEditSchedule As Global.System.Web.UI.WebControls.CheckBox
	Protected WithEvents txtEditSchedule As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents tabAlert As Global.DevExpress.Web.ContentControl
	Protected WithEvents rdoIsAlert As Global.DevExpress.Web.ASPxRadioButtonList
	Protected WithEvents rdoSaveEmptyAlert As Global.DevExpress.Web.ASPxRadioButtonList
	Protected WithEvents cboAlertColumnList As Global.DevExpress.Web.ASPxComboBox
	''' <summary>
	''' The two ObjectDataSource controls are declared next to the alert grid and the alert column
	''' list. Their select methods run when a bound control requests data, not when this field is
	''' assigned.
	''' </summary>
	Protected WithEvents dataAlerts As Global.System.Web.UI.WebControls.ObjectDataSource
	Protected WithEvents dataOperators As Global.System.Web.UI.WebControls.ObjectDataSource
	''' <summary>
	''' An ASPxGridView bound through a DataSourceID calls the data source's select method whenever
	''' it needs rows, which can happen on callbacks as well as full postbacks.
	''' </summary>
	Protected WithEvents grdAlerts As Global.DevExpress.Web.ASPxGridView
	Protected WithEvents tabUnmanaged As Global.DevExpress.Web.ContentControl
	Protected WithEvents pnlUnmanagedOutput As Global.DevExpress.Web.ASPxRoundPanel
	Protected WithEvents rdoUnmanagedOutput As Global.DevExpress.Web.ASPxRadioButtonList
	Protected WithEvents ASPxUnmanagedFileName As Global.DevExpress.Web.ASPxTextBox
	Protected WithEvents chkUseOutputFileName As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents pnlFTP As Global.DevExpress.Web.ASPxRoundPanel
	Protected WithEvents ASPxrdoFTPType As Global.DevExpress.Web.ASPxRadioButtonList
	Protected WithEvents ASPxtxtHostname As Global.DevExpress.Web.ASPxTextBox
	Protected WithEvents ASPxtxtFTPPort As Global.DevExpress.Web.ASPxTextBox
	Protected WithEvents cboTransferType As Global.DevExpress.Web.ASPxComboBox
	Protected WithEvents cboConnectMode As Global.DevExpress.Web.ASPxComboBox
	Protected WithEvents ASPxtxtUsername As Global.DevExpress.Web.ASPxTextBox
	''' <summary>
	''' ASPxtxtFTPPassword, ASPxtxtCurrentPassword and ASPxtxtFTPPassphrase are separate text boxes,
	''' so code that stores credentials has to choose among three independently posted values.
	''' </summary>
	Protected WithEvents ASPxtxtFTPPassword As Global.DevExpress.Web.ASPxTextBox
	Protected WithEvents ASPxtxtCurrentPassword As Global.DevExpress.Web.ASPxTextBox
	Protected WithEvents ASPxtxtFTPPassphrase As Global.DevExpress.Web.ASPxTextBox
	Protected WithEvents ASPxtxtFTPRemoteFolder As Global.DevExpress.Web.ASPxTextBox
	Protected WithEvents ASPxchkFTPFilename As Global.DevExpress.Web.ASPxCheckBox
	Protected WithEvents ASPxtxtFTPFileName As Global.DevExpress.Web.ASPxTextBox
	Protected WithEvents pnlPrinter As Global.DevExpress.Web.ASPxRoundPanel
	Protected WithEvents PrinterRow As Global.System.Web.UI.HtmlControls.HtmlTableRow
	Protected WithEvents ddlPrinters As Global.System.Web.UI.WebControls.DropDownList
	Protected WithEvents txtPrinter As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button
	''' <summary>
	''' btnCancel is a standard Button, so it also triggers validation by default. Invalid input can
	''' stop a cancel unless its markup sets CausesValidation to False.
	''' </summary>
	Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
	Protected WithEvents lblValidationSummary As Global.System.Web.UI.WebControls.Label
	''' <summary>
	''' ValidationSummary lists the ErrorMessage of every failed validator in its group.
	''' lblValidationSummary and lblValidationSummaryTop only show text that server code assigns.
	''' </summary>
	Protected WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

	''' <summary>
	''' Each request builds a new page instance, so this starts as Nothing on every request,
	''' postbacks included. Nothing assigned to it carries over to the next request unless it is
	''' kept in view state, session or cache.
	''' </summary>
	Private _dsOperators As DataSet

End Class
