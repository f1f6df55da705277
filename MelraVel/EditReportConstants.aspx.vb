Imports DevExpress.Web
Imports System.Web.UI.WebControls
Imports Dorveno
Imports FenreNix
Imports Dorveno.Common

''' <summary>
''' Admin settings page that loads global report-server settings into a tabbed form and writes them
''' back on Save. Page_Load turns away sessions with no user, or whose user is neither super user
''' nor administrator. It fills the controls through PopulateControls only on the first request, and
''' for administrators it disables every tab except index 6. On Save, most values go straight to the
''' key/value config through Utilities.UpdateDorvenoConfig as they are read, a few sit on a
''' ReportConstant object fetched at the start and persisted once near the end, and the publishing
''' flags are saved through PublishingConstants. Switching password encryption on or off also
''' rewrites every stored user password, database password and connection string through
''' EncryptAllData or DecryptAllData, and side buttons purge the cache, send a test e-mail and
''' recompute each scheduled job's next run date.
''' </summary>
Public Class EditReportConstants
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Control fields bound by ID to the page markup; WithEvents lets the Handles clauses below
    ''' attach to their events.
    ''' </summary>
    Protected WithEvents ASPxPageControl1 As Global.DevExpress.Web.ASPxPageControl
    Protected WithEvents tabGeneral As Global.DevExpress.Web.ContentControl
    Protected WithEvents chkUseWindowsUserId As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUseRowSecurity As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUseReportSecurity As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkIncludeDate As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowParameters As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkEncryptPasswords As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMinimalHomePage As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkDisplayFavorites As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkRSExpressActive As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkRSExpressUseKey As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkRSExpressEncryptedUserName As Global.System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' Shares one Click handler with ASPxbtnPurgeCache, so either button runs the same cache purge.
    ''' </summary>
    Protected WithEvents ASPxPurgeCache1 As Global.DevExpress.Web.ASPxButton
    Protected WithEvents txtCompanyName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtHelpLine As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFooterText As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtHomeTitle As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtHomePageText As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlDefaultStyleSheet As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlTheme As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtHomePageMessage As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents dataLinks As Global.System.Web.UI.WebControls.ObjectDataSource
    Protected WithEvents gridLinks As Global.DevExpress.Web.ASPxGridView
    Protected WithEvents chkRequireTitle As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkRequireDescription As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkRequireAuthor As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkRequireAuthorContact As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents optViewerCR As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents optViewerPDF As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents optPrintPDF As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents optPrintActiveX As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents chkGlobalPrintSecurity As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkGlobalExportSecurity As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkRefreshToolbarButton As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkSearchToolbarButton As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkOpenHyperlinks As Global.System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' Each item's Value is an integer flag. Save adds the selected values into
    ''' AllowedExportFormats, and PopulateControls splits that sum back into checked items by powers
    ''' of two from 1024 down to 1.
    ''' </summary>
    Protected WithEvents chkAllowedExports As Global.System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents lblSchedulerOptions As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents lblHistoryDuration As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents ASPxtxtScheduleHistoryDuration As Global.DevExpress.Web.ASPxTextBox
    Protected WithEvents valScheduleHistoryDuration As Global.System.Web.UI.WebControls.RangeValidator
    Protected WithEvents ASPxlblScheduleHistoryType As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents ASPxcboScheduleHistoryType As Global.DevExpress.Web.ASPxComboBox
    Protected WithEvents ASPxlblPrintOptions As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents ASPxrdoPrintOptions As Global.DevExpress.Web.ASPxRadioButtonList
    Protected WithEvents ASPxlblAdobeReaderLocation As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents ASPxtxtAdobeReaderLocation As Global.DevExpress.Web.ASPxTextBox
    Protected WithEvents ASPxlblLimitScheduler As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents ASPxchkLimitSchedulers As Global.DevExpress.Web.ASPxCheckBox
    Protected WithEvents ASPxlblSchedulerLookback As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents spinLookback As Global.DevExpress.Web.ASPxSpinEdit
    Protected WithEvents ASPxlblSchedulerErrorEmail As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents ASPxtxtScheduleErrorEmail As Global.DevExpress.Web.ASPxTextBox
    Protected WithEvents ASPxlbl As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents ASPxrdoNightlyCleanup As Global.DevExpress.Web.ASPxRadioButtonList
    Protected WithEvents ASPxtimeNightlyCleanup As Global.DevExpress.Web.ASPxTimeEdit
    Protected WithEvents ASPxlblNextRunDate As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents btnNextRunDate As Global.DevExpress.Web.ASPxButton
    Protected WithEvents ContentControl1 As Global.DevExpress.Web.ContentControl
    Protected WithEvents ASPxlblErrorEmailAddress As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents ASPxtxtErrorEmailAddress As Global.DevExpress.Web.ASPxTextBox
    Protected WithEvents ASPxlblEmailOneAtATime As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents ASPxchkEmailOneAtATime As Global.DevExpress.Web.ASPxCheckBox
    Protected WithEvents ASPxlblTestEmailSettings As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents ASPxtxtEmailTestAddress As Global.DevExpress.Web.ASPxTextBox
    Protected WithEvents ASPxbtnTestEmail As Global.DevExpress.Web.ASPxButton
    Protected WithEvents ASPxlblEmailTestResults As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents ASPxchkEnableTraceLog As Global.DevExpress.Web.ASPxCheckBox
    Protected WithEvents ASPxchkEnableSchedulerLog As Global.DevExpress.Web.ASPxCheckBox
    Protected WithEvents ASPxlblFTPLog As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents ASPxcboFTPLog As Global.DevExpress.Web.ASPxComboBox
    Protected WithEvents ASPxbtnPurgeCache As Global.DevExpress.Web.ASPxButton
    Protected WithEvents lblLicenseKey As Global.DevExpress.Web.ASPxLabel
    Protected WithEvents ASPxtxtProductKey As Global.DevExpress.Web.ASPxTextBox
    Protected WithEvents ASPxbtnSave As Global.DevExpress.Web.ASPxButton
    Protected WithEvents ASPxbtnCancel As Global.DevExpress.Web.ASPxButton

    ''' <summary>
    ''' Writes every control back to its store, then redirects home. Config keys are written one at
    ''' a time as they are reached, so an exception part way through leaves the earlier keys already
    ''' saved. Fields set on RSC, including company name, help line, footer, stylesheet and product
    ''' key, are only persisted by the UpdateReportConstant call near the end. The home page message
    ''' is stored trimmed, while the title and home text keep their whitespace.
    ''' </summary>
    Private Sub ASPxbtnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ASPxbtnSave.Click
        ' Loaded first so that every property set below collects on one object that is saved in a
        ' single call; DefaultStyleSheet takes the value of the item bound in PopulateStyleList.
        Dim RSC As FenreNix.ReportConstant = FenreNix.ReportConstant.GetReportConstant()

        'IntegratedSecurity
        If chkUseWindowsUserId.Checked Then
            ' Checkbox flags are stored as the strings "1" or "0" throughout this handler, the
            ' form GetDorvenoConfigBooleanValue reads back in PopulateControls.
            Utilities.UpdateDorvenoConfig("UseIntegratedSecurity", "1")
        Else
            Utilities.UpdateDorvenoConfig("UseIntegratedSecurity", "0")
        End If

        'RowSecurity
        RSC.UseRowSecurity = chkUseRowSecurity.Checked

        'Report Security
        RSC.UseReportSecurity = chkUseReportSecurity.Checked

        'Show time stamp
        Dim strIncludeDate As String
        If chkIncludeDate.Checked Then
            strIncludeDate = "1"
        Else
            strIncludeDate = "0"
        End If
        Utilities.UpdateDorvenoConfig("IncludeDate", strIncludeDate)

        'Show parameters at report level
        Dim strShowParameters As String
        If chkShowParameters.Checked Then
            strShowParameters = "1"
        Else
            strShowParameters = "0"
        End If
        Utilities.UpdateDorvenoConfig("ShowAllParameters", strShowParameters)

        'EncryptPasswords
        Dim EncryptionOnBeforeUpdate As Boolean = RSCommon.IsEncryptPasswordsOn()
        Dim EncryptionOnNow As Boolean = False

        Dim strEncryptPass As String
        If chkEncryptPasswords.Checked Then
            EncryptionOnNow = True
            strEncryptPass = "1"
        Else
            EncryptionOnNow = False
            strEncryptPass = "0"
        End If

        ' Stored secrets are converted only when the checkbox differs from the prior state. For
        ' example, prior off and now checked runs EncryptAllData once, while saving with the box
        ' unchanged touches no passwords. Acting on the checkbox alone would encrypt or decrypt
        ' values that were already converted on an earlier save.
        If EncryptionOnBeforeUpdate <> EncryptionOnNow Then
            If EncryptionOnNow Then
                EncryptAllData()
            Else
                DecryptAllData()
            End If
        End If
        ' The new flag is written only after the conversion, so if EncryptAllData or
        ' DecryptAllData throws, the stored flag keeps its old value and the rest of the save is
        ' skipped.
        Utilities.UpdateDorvenoConfig("EncryptPasswords", strEncryptPass)

        'RSExpressActive
        Dim strRSExpressActive As String
        If chkRSExpressActive.Checked Then
            strRSExpressActive = "1"
        Else
            strRSExpressActive = "0"
        End If
        Utilities.UpdateDorvenoConfig("RSExpressActive", strRSExpressActive)

        'RSExpressUseKey
        Dim strRSExpressUseKey As String
        If chkRSExpressUseKey.Checked Then
            strRSExpressUseKey = "1"
        Else
            strRSExpressUseKey = "0"
        End If
        Utilities.UpdateDorvenoConfig("RSExpressUseUniqueKey", strRSExpressUseKey)

        Dim strRSExpressEncryptedUserName As String
        If chkRSExpressEncryptedUserName.Checked Then
            strRSExpressEncryptedUserName = "1"
        Else
            strRSExpressEncryptedUserName = "0"
        End If
        Utilities.UpdateDorvenoConfig("RSExpressUseEncryptedUserName", strRSExpressEncryptedUserName)

        'Show minimized home page
        Dim strMinimalHomePage As String
        If chkMinimalHomePage.Checked Then
            strMinimalHomePage = "1"
        Else
            strMinimalHomePage = "0"
        End If
        Utilities.UpdateDorvenoConfig("MinimizeHomePageData", strMinimalHomePage)

        'Display Favorites
        Dim strDisplayFavorites As String
        If chkDisplayFavorites.Checked Then
            strDisplayFavorites = "1"
        Else
            strDisplayFavorites = "0"
        End If
        Utilities.UpdateDorvenoConfig("DisplayFavorites", strDisplayFavorites)


        'Company name
        RSC.CompanyName = txtCompanyName.Text
        'help line
        RSC.HelpLine = txtHelpLine.Text
        'footer text
        RSC.FooterText = txtFooterText.Text
        'style sheet
        RSC.DefaultStyleSheet = ddlDefaultStyleSheet.SelectedItem.Value

        'Home page title
        Utilities.UpdateDorvenoConfig("DorvenoHomeTitle", txtHomeTitle.Text)
        'home page message
        Utilities.UpdateDorvenoConfig("DorvenoHomeMessage", txtHomePageText.Text)
        'home page message
        Utilities.UpdateDorvenoConfig("HomePageMessage", txtHomePageMessage.Text.Trim)
        'Theme
        Utilities.UpdateDorvenoConfig("Theme", ddlTheme.SelectedValue)

        'Publishing options
        Dim pubOptions As New PublishingConstants
        ' A fresh PublishingConstants is filled from the four checkboxes and saved by UpdateDb;
        ' PopulatePublishingControls reads the same four properties back from a new instance.
        pubOptions.TitleIsRequired = chkRequireTitle.Checked
        pubOptions.DescriptionIsRequired = chkRequireDescription.Checked
        pubOptions.AuthorIsRequired = chkRequireAuthor.Checked
        pubOptions.AuthorContactIsRequired = chkRequireAuthorContact.Checked
        pubOptions.UpdateDb()

        'Update print mode for none LogOn Print URL request
        If optPrintPDF.Checked Then
            FenreNix.ReportViewerOptions.UpdateReportViewerOption("pdf")
        Else
            FenreNix.ReportViewerOptions.UpdateReportViewerOption("ActiveX")
        End If

        'Default Report Viewer and default print viewer.
        Dim strDefViewer As String = ""
        ' Both the CR radio and the fallback branch give "CRWebViewer", so only a checked PDF
        ' radio stores "PDF".
        If optViewerCR.Checked Then
            strDefViewer = "CRWebViewer"
        ElseIf optViewerPDF.Checked Then
            strDefViewer = "PDF"
        Else
            strDefViewer = "CRWebViewer"
        End If
        Utilities.UpdateDorvenoConfig("DefaultViewer", strDefViewer)

        'chkGlobalPrintSecurity
        Dim strGlobalPrintSecurity As String
        If chkGlobalPrintSecurity.Checked Then
            strGlobalPrintSecurity = "1"
        Else
            strGlobalPrintSecurity = "0"
        End If
        Utilities.UpdateDorvenoConfig("GlobalPrintSecurity", strGlobalPrintSecurity)

        'chkGlobalExportSecurity
        Dim strGlobalExportSecurity As String
        If chkGlobalExportSecurity.Checked Then
            strGlobalExportSecurity = "1"
        Else
            strGlobalExportSecurity = "0"
        End If
        Utilities.UpdateDorvenoConfig("GlobalExportSecurity", strGlobalExportSecurity)

        'chkRefreshToolbarButton
        Dim strRefreshToolbarButton As String
        If chkRefreshToolbarButton.Checked Then
            strRefreshToolbarButton = "1"
        Else
            strRefreshToolbarButton = "0"
        End If
        ' The checkbox state is stored as is under the hideRefreshToolbarButton key, so checked
        ' means the key holds "1"; PopulateControls reads it back the same way without inverting
        ' it.
        Utilities.UpdateDorvenoConfig("hideRefreshToolbarButton", strRefreshToolbarButton)

        'chkSearchToolbarButton
        Dim strSearchToolbarButton As String
        If chkSearchToolbarButton.Checked Then
            strSearchToolbarButton = "1"
        Else
            strSearchToolbarButton = "0"
        End If
        Utilities.UpdateDorvenoConfig("hideSearchToolbarButton", strSearchToolbarButton)

        'chkOpenHyperlinks
        Dim strOpenHyperlinks As String
        If chkOpenHyperlinks.Checked Then
            strOpenHyperlinks = "1"
        Else
            strOpenHyperlinks = "0"
        End If
        Utilities.UpdateDorvenoConfig("OpenHyperlinks", strOpenHyperlinks)

        'Process the Allowed Export formats
        Dim intAllowedExportFormats As Integer = 0

        Dim liItem As ListItem
        ' Selected item values are added together; with items valued as distinct powers of two,
        ' checking 1, 4 and 32 stores 37. With nothing checked the stored value is "0", which
        ' PopulateControls treats as no stored selection, leaving the markup's default checks on
        ' the next load.
        For Each liItem In chkAllowedExports.Items
            If liItem.Selected Then
                intAllowedExportFormats = intAllowedExportFormats + CInt(liItem.Value)
            End If
        Next
        Utilities.UpdateDorvenoConfig("AllowedExportFormats", intAllowedExportFormats.ToString)

        ' A blank or whitespace-only duration is stored as "0"; otherwise the untrimmed text is
        ' stored.
        If Me.ASPxtxtScheduleHistoryDuration.Text.Trim.Length > 0 Then
            Utilities.UpdateDorvenoConfig("ScheduleHistoryDuration", Me.ASPxtxtScheduleHistoryDuration.Text)
        Else
            Utilities.UpdateDorvenoConfig("ScheduleHistoryDuration", "0")
        End If

        ' Each of these lists must have a selected item, since SelectedItem.Value is read
        ' directly; PopulateControls selects one from the stored value on first load.
        Utilities.UpdateDorvenoConfig("ScheduleHistoryType", Me.ASPxcboScheduleHistoryType.SelectedItem.Value.ToString)
        Utilities.UpdateDorvenoConfig("PrintMethod", Me.ASPxrdoPrintOptions.SelectedItem.Value.ToString)
        Utilities.UpdateDorvenoConfig("AdobeLocation", Me.ASPxtxtAdobeReaderLocation.Text.Trim)
        If Me.ASPxchkLimitSchedulers.Checked Then
            Utilities.UpdateDorvenoConfig("LimitSchedulers", "1")
        Else
            Utilities.UpdateDorvenoConfig("LimitSchedulers", "0")
        End If
        ' The spin editor's Value is stored as text; PopulateControls reads the same key back with
        ' a default of "10".
        Utilities.UpdateDorvenoConfig("ScheduleMissedJobsDuration", Me.spinLookback.Value.ToString)
        Utilities.UpdateDorvenoConfig("ScheduleErrorEmail", Me.ASPxtxtScheduleErrorEmail.Text.Trim)
        Utilities.UpdateDorvenoConfig("ErrorEmailAddresses", Me.ASPxtxtErrorEmailAddress.Text)
        Dim strEmailOneAtATime As String
        If Me.ASPxchkEmailOneAtATime.Checked Then
            strEmailOneAtATime = "1"
        Else
            strEmailOneAtATime = "0"
        End If
        Utilities.UpdateDorvenoConfig("eMailOneAtATime", strEmailOneAtATime)

        ' Stores the value of the selected cleanup radio item; PopulateControls treats any stored
        ' value other than "on" as off.
        Utilities.UpdateDorvenoConfig("CleanupUtility", Me.ASPxrdoNightlyCleanup.SelectedItem.Value.ToString)
        ' The time is stored with DateTime.ToString and read back in PopulateControls through
        ' IsDate and CDate, so both directions use the current culture's date format.
        Utilities.UpdateDorvenoConfig("CleanupUtilityTime", Me.ASPxtimeNightlyCleanup.DateTime.ToString)

        Dim strEnableTraceLog As String
        If Me.ASPxchkEnableTraceLog.Checked Then
            strEnableTraceLog = "1"
        Else
            strEnableTraceLog = "0"
        End If
        Utilities.UpdateDorvenoConfig("TraceLog", strEnableTraceLog)
        Dim strEnableSchedulerLog As String
        If Me.ASPxchkEnableSchedulerLog.Checked Then
            strEnableSchedulerLog = "1"
        Else
            strEnableSchedulerLog = "0"
        End If
        Utilities.UpdateDorvenoConfig("SchedulerTraceLog", strEnableSchedulerLog)

        Utilities.UpdateDorvenoConfig("SchedulerFTPLogType", Me.ASPxcboFTPLog.SelectedItem.Value.ToString)
        ' The last field put on RSC before the single UpdateReportConstant call persists all of
        ' its changes.
        RSC.ProductKey = Me.ASPxtxtProductKey.Text
        FenreNix.ReportConstant.UpdateReportConstant(RSC)

        Dim lm As New LicenseManager

        Dim TrialMessage As String
        TrialMessage = lm.TrialMessage
        ' Blank or whitespace-only trial text is stored as an empty string, so the TrialMessage
        ' session key is set after every successful save.
        If TrialMessage.Trim.Length > 0 Then
            Session.Add("TrialMessage", TrialMessage)
        Else
            Session.Add("TrialMessage", "")
        End If

        Response.Redirect("Home.aspx")

    End Sub

    ''' <summary>
    ''' Leaves for Home.aspx without writing anything, so edits on any tab are discarded.
    ''' </summary>
    Private Sub ASPxbtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ASPxbtnCancel.Click
        Response.Redirect("Home.aspx")
    End Sub

    ''' <summary>
    ''' Passes an empty string to PurgeCache, unlike EncryptAllData and DecryptAllData, which pass
    ''' "user".
    ''' </summary>
    Private Sub ASPxbtnPurgeCache_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ASPxbtnPurgeCache.Click, ASPxPurgeCache1.Click
        FenreNix.RSBase.PurgeCache("")
    End Sub

    ''' <summary>
    ''' Sends one test message to the entered address. Only a blank or whitespace-only address is
    ''' rejected, with a message in ASPxlblEmailTestResults. Any other text goes to SendEmail
    ''' untrimmed, and the result label is not set on the sending path.
    ''' </summary>
    Private Sub ASPxbtnTestEmail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ASPxbtnTestEmail.Click
        If ASPxtxtEmailTestAddress.Text.Trim.Length > 0 Then
            Dim ProdName As String = FenreNix.ReportConstant.GetReportConstantProductName

            Dim TestMessage As String = ""
            ' Falls back to the fixed product name in the body when GetReportConstantProductName
            ' returns blank or whitespace.
            If ProdName.Trim.Length > 0 Then
                TestMessage = "Test message from " & ProdName
            Else
                TestMessage = "Test message from Dorveno"
            End If

            ' A note is written to the trace log before sending only when tracing is on; the log
            ' is opened and closed around that one comment.
            If RSCommon.IsTraceLogOn() Then
                Dim PreviousTrace As New EVSATOLog
                PreviousTrace.WriteComment("Email test to " & ASPxtxtEmailTestAddress.Text)
                PreviousTrace.Close()
            End If

            RSCommon.SendEmail(ASPxtxtEmailTestAddress.Text, "", "Email Test Message", TestMessage, "")
        Else
            ASPxlblEmailTestResults.Text = "You need to enter a valid email address"
            ASPxlblEmailTestResults.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Rewrites each scheduled job's stored next run date from its NextScheduledRun value. Fetching
    ''' and updating have separate Try blocks. If fetching fails, the error is logged and lstJobs
    ''' stays the empty list created above, so the loop does nothing and no second error is logged.
    ''' </summary>
    Protected Sub btnNextRunDate_Click(sender As Object, e As EventArgs) Handles btnNextRunDate.Click
        Dim lstJobs As New List(Of FenreNix.ScheduleJob)
        Dim ActiveJob As New FenreNix.ScheduleJob
        Try
            lstJobs = FenreNix.ScheduleJob.GetScheduleJobs
        Catch ex As Exception
            Dim MyTrace As New EVSATOLog
            MyTrace.WriteComment("Error getting the list of jobs to update the NextRunDate value")
            MyTrace.WriteComment(ex.Message)
            MyTrace.Close()
        End Try

        ' The Try wraps the whole loop, so the first failing update stops the remaining jobs.
        ' ActiveJob is the loop variable declared outside, so it still holds the job being
        ' processed, and that job's ID goes into the log.
        Try
            For Each ActiveJob In lstJobs
                FenreNix.ScheduleJob.UpdateNextRunDate(ActiveJob.NextScheduledRun, ActiveJob.ID)
            Next
        Catch ex As Exception
            Dim MyTrace As New EVSATOLog
            MyTrace.WriteComment("Error getting the list of jobs to update the NextRunDate value for JobID: " & ActiveJob.ID)
            MyTrace.WriteComment(ex.Message)
            MyTrace.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Runs on every request, including postbacks: it prefixes the title, checks the session user,
    ''' fills the form on the first request only, and restricts tabs for administrators.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim ProdName As String = FenreNix.ReportConstant.GetReportConstantProductName

        If ProdName.Trim.Length > 0 Then
            ' For example, product name "X" and markup title "Settings" give "X :: Settings"; a
            ' blank name leaves the title unchanged.
            Me.Page.Title = ProdName & " :: " & Me.Page.Title
        End If

        ' The session holds the logged-in FenreNix.User under "RSUser"; a missing user is sent to
        ' the error page with code 022 and this page's name.
        Dim ActiveUser As FenreNix.User = Session("RSUser")
        If ActiveUser Is Nothing Then
            'No logged-in user, send them to an error page
            Response.Redirect("ApplicationError.aspx?Error=022&Page=EditReportConstants.aspx")
            Return
        End If
        ' Users who are neither super users nor administrators go to the same error page, with
        ' their login added to the query string.
        If Not ActiveUser.IsSuperUser AndAlso Not ActiveUser.IsAdministrator Then
            Response.Redirect(String.Format("ApplicationError.aspx?Error=022&User={0}&Page=EditReportConstants.aspx", ActiveUser.UserLogin))
        End If

        ' Filling only on the first request keeps the values posted back from the form, so Save
        ' reads what the user edited rather than freshly loaded settings.
        If Not Page.IsPostBack Then
            PopulateControls()
        End If

        'Disable Security Tabs for administrators
        If ActiveUser.IsAdministrator Then
            ' Any administrator, including one who is also a super user, gets tabs 0 to 5 and 7
            ' disabled and tab 6 selected, so tab 6 is the only one this code leaves enabled for
            ' them. The indexes follow the tab order in the markup, so adding or reordering tabs
            ' changes which tabs are locked.
            Me.ASPxPageControl1.TabPages(0).Enabled = False
            Me.ASPxPageControl1.TabPages(1).Enabled = False
            Me.ASPxPageControl1.TabPages(2).Enabled = False
            Me.ASPxPageControl1.TabPages(3).Enabled = False
            Me.ASPxPageControl1.TabPages(4).Enabled = False
            Me.ASPxPageControl1.TabPages(5).Enabled = False
            Me.ASPxPageControl1.TabPages(7).Enabled = False
            Me.ASPxPageControl1.ActiveTabIndex = 6
        End If

    End Sub

    ''' <summary>
    ''' Loads every stored setting into its control. Boolean config keys are read with
    ''' GetDorvenoConfigBooleanValue and a default string, and other keys with
    ''' GetDorvenoConfigStringValue. Fields that Save writes to the ReportConstant row are read from
    ''' RSC, so each value comes from the same store it is saved to.
    ''' </summary>
    Private Sub PopulateControls()
        Dim RSC As FenreNix.ReportConstant = FenreNix.ReportConstant.GetReportConstant()
        '   Populate
        'IntegratedSecurity
        chkUseWindowsUserId.Checked = Utilities.GetDorvenoConfigBooleanValue("UseIntegratedSecurity", "0")

        'UseRowSecurity
        chkUseRowSecurity.Checked = RSC.UseRowSecurity

        'UseReportSecurity
        chkUseReportSecurity.Checked = RSC.UseReportSecurity

        'PrintMode for none LogOn Print URL request
        Try
            ' Any exception while reading the global print mode selects the PDF radio; a value
            ' other than "pdf" selects ActiveX.
            If FenreNix.ReportViewerOptions.GetReportViewerGlobalPrintMode = "pdf" Then
                optPrintPDF.Checked = True
            Else
                optPrintActiveX.Checked = True
            End If
        Catch ex As Exception
            optPrintPDF.Checked = True
        End Try


        'Show time stamp
        If Utilities.GetDorvenoConfigBooleanValue("IncludeDate", "0") Then
            chkIncludeDate.Checked = True
        Else
            chkIncludeDate.Checked = False
        End If

        'Show parameters at report level
        If Utilities.GetDorvenoConfigBooleanValue("ShowAllParameters", "1") Then
            chkShowParameters.Checked = True
        Else
            chkShowParameters.Checked = False
        End If

        'Populate ErrorEmailAddress
        Me.ASPxtxtErrorEmailAddress.Text = Utilities.GetDorvenoConfigStringValue("ErrorEmailAddresses", "support@helpdesk.example")

        If Utilities.GetDorvenoConfigBooleanValue("GlobalPrintSecurity", "0") Then
            chkGlobalPrintSecurity.Checked = True
        Else
            chkGlobalPrintSecurity.Checked = False
        End If

        If Utilities.GetDorvenoConfigBooleanValue("GlobalExportSecurity", "0") Then
            chkGlobalExportSecurity.Checked = True
        Else
            chkGlobalExportSecurity.Checked = False
        End If

        If Utilities.GetDorvenoConfigBooleanValue("hideRefreshToolbarButton", "0") Then
            chkRefreshToolbarButton.Checked = True
        Else
            chkRefreshToolbarButton.Checked = False
        End If

        If Utilities.GetDorvenoConfigBooleanValue("hideSearchToolbarButton", "0") Then
            chkSearchToolbarButton.Checked = True
        Else
            chkSearchToolbarButton.Checked = False
        End If

        If Utilities.GetDorvenoConfigBooleanValue("OpenHyperlinks", "0") Then
            chkOpenHyperlinks.Checked = True
        Else
            chkOpenHyperlinks.Checked = False
        End If

        'EncryptPasswords
        If Utilities.GetDorvenoConfigBooleanValue("EncryptPasswords", "0") Then
            chkEncryptPasswords.Checked = True
        Else
            chkEncryptPasswords.Checked = False
        End If

        ' Unlike most flags here, this one defaults to "1", so a missing key shows the box
        ' checked; ShowAllParameters and RSExpressActive also default to "1".
        If Utilities.GetDorvenoConfigBooleanValue("eMailOneAtATime", "1") Then
            Me.ASPxchkEmailOneAtATime.Checked = True
        Else
            Me.ASPxchkEmailOneAtATime.Checked = False
        End If

        'DefaultReportViewer
        Dim strDefaultViewer As String
        ' Only the exact strings "CRWebViewer" and "PDF" are recognised; anything else shows the
        ' CR radio.
        strDefaultViewer = Utilities.GetDorvenoConfigStringValue("DefaultViewer", "CRWebViewer")
        Select Case strDefaultViewer
            Case "CRWebViewer"
                optViewerCR.Checked = True
            Case "PDF"
                optViewerPDF.Checked = True
            Case Else
                optViewerCR.Checked = True
        End Select

        'RSExpressActive
        chkRSExpressActive.Checked = Utilities.GetDorvenoConfigBooleanValue("RSExpressActive", "1")

        'Unique key
        chkRSExpressUseKey.Checked = Utilities.GetDorvenoConfigBooleanValue("RSExpressUseUniqueKey", "0")

        'RSExpressEncryptedUserName
        chkRSExpressEncryptedUserName.Checked = Utilities.GetDorvenoConfigBooleanValue("RSExpressUseEncryptedUserName", "0")

        'Minimize home page
        chkMinimalHomePage.Checked = Utilities.GetDorvenoConfigBooleanValue("MinimizeHomePageData", "0")

        'Display Favorites
        chkDisplayFavorites.Checked = Utilities.GetDorvenoConfigBooleanValue("DisplayFavorites", "0")

        'Company name
        txtCompanyName.Text = RSC.CompanyName
        'help line
        txtHelpLine.Text = RSC.HelpLine
        'footer text
        txtFooterText.Text = RSC.FooterText
        'Home Title
        txtHomeTitle.Text = Utilities.GetDorvenoConfigStringValue("DorvenoHomeTitle", "Home")
        'home page text
        txtHomePageText.Text = Utilities.GetDorvenoConfigStringValue("DorvenoHomeMessage", "Dorveno allows you to publish and schedule your Crystal Reports, Office documents, Acrobat documents and hyperlinks in a secure central location.")

        ' Binds the stylesheet list and selects the stored one; PopulateStyleList handles a stored
        ' name that is no longer in the list.
        PopulateStyleList(RSC.DefaultStyleSheet)

        txtHomePageMessage.Text = Utilities.GetDorvenoConfigStringValue("HomePageMessage", "")

        'Theme
        ddlTheme.SelectedValue = Utilities.GetDorvenoConfigStringValue("Theme", "Office2010Blue")

        PopulatePublishingControls()

        'Export Options
        Dim ExportFormats As Integer = 0
        ' The key is read twice. A blank stored value leaves ExportFormats at 0, and a missing key
        ' yields the default 1791.
        If Utilities.GetDorvenoConfigStringValue("AllowedExportFormats", "1791") <> "" Then
            ExportFormats = CInt(Utilities.GetDorvenoConfigStringValue("AllowedExportFormats", "1791"))
        End If


        ' Decodes the flag sum greedily from 1024 down to 1: each power not above the remainder
        ' has its item checked and is then subtracted. The default 1791 is 1024 + 512 + 255, so
        ' every item except 256 ends up checked, and a stored 37 checks 32, 4 and 1. A zero sum
        ' skips ClearSelection, leaving the markup's default checks.
        If ExportFormats > 0 Then
            chkAllowedExports.ClearSelection()

            ' Each power is subtracted at most once, so a sum above 2047 checks every item and
            ' leaves a remainder that is ignored; for example, 3000 ends with 953 left over.
            If ExportFormats >= 1024 Then
                For Each liItem As ListItem In chkAllowedExports.Items
                    If liItem.Value = "1024" Then liItem.Selected = True
                Next
                ExportFormats = ExportFormats - 1024
            End If
            If ExportFormats >= 512 Then
                For Each liItem As ListItem In chkAllowedExports.Items
                    If liItem.Value = "512" Then liItem.Selected = True
                Next
                ExportFormats = ExportFormats - 512
            End If
            If ExportFormats >= 256 Then
                For Each liItem As ListItem In chkAllowedExports.Items
                    If liItem.Value = "256" Then liItem.Selected = True
                Next
                ExportFormats = ExportFormats - 256
            End If
            If ExportFormats >= 128 Then
                For Each liItem As ListItem In chkAllowedExports.Items
                    If liItem.Value = "128" Then liItem.Selected = True
                Next
                ExportFormats = ExportFormats - 128
            End If
            If ExportFormats >= 64 Then
                For Each liItem As ListItem In chkAllowedExports.Items
                    If liItem.Value = "64" Then liItem.Selected = True
                Next
                ExportFormats = ExportFormats - 64
            End If
            If ExportFormats >= 32 Then
                For Each liItem As ListItem In chkAllowedExports.Items
                    If liItem.Value = "32" Then liItem.Selected = True
                Next
                ExportFormats = ExportFormats - 32
            End If
            If ExportFormats >= 16 Then
                For Each liItem As ListItem In chkAllowedExports.Items
                    If liItem.Value = "16" Then liItem.Selected = True
                Next
                ExportFormats = ExportFormats - 16
            End If
            If ExportFormats >= 8 Then
                For Each liItem As ListItem In chkAllowedExports.Items
                    If liItem.Value = "8" Then liItem.Selected = True
                Next
                ExportFormats = ExportFormats - 8
            End If
            If ExportFormats >= 4 Then
                For Each liItem As ListItem In chkAllowedExports.Items
                    If liItem.Value = "4" Then liItem.Selected = True
                Next
                ExportFormats = ExportFormats - 4
            End If
            If ExportFormats >= 2 Then
                For Each liItem As ListItem In chkAllowedExports.Items
                    If liItem.Value = "2" Then liItem.Selected = True
                Next
                ExportFormats = ExportFormats - 2
            End If
            If ExportFormats >= 1 Then
                For Each liItem As ListItem In chkAllowedExports.Items
                    If liItem.Value = "1" Then liItem.Selected = True
                Next
                ExportFormats = ExportFormats - 1
            End If
        End If

        ASPxtxtScheduleHistoryDuration.Text = Utilities.GetDorvenoConfigStringValue("ScheduleHistoryDuration", "30")

        ' Only "items", "days" and "off" select an entry; any other stored value leaves the combo
        ' as set in markup.
        Dim _ScheduleHistoryType As String = Utilities.GetDorvenoConfigStringValue("ScheduleHistoryType", "off")
        Select Case _ScheduleHistoryType
            Case "items"
                ASPxcboScheduleHistoryType.Items.FindByValue("items").Selected = True
            Case "days"
                ASPxcboScheduleHistoryType.Items.FindByValue("days").Selected = True
            Case "off"
                ASPxcboScheduleHistoryType.Items.FindByValue("off").Selected = True
        End Select

        Dim _PrintMethod As String = Utilities.GetDorvenoConfigStringValue("PrintMethod", "")
        ' A blank PrintMethod leaves the radio list as set in markup; a non-blank one is looked up
        ' by item value.
        If _PrintMethod.Trim.Length > 0 Then
            ASPxrdoPrintOptions.Items.FindByValue(_PrintMethod).Selected = True
        End If

        ASPxtxtAdobeReaderLocation.Text = Utilities.GetDorvenoConfigStringValue("AdobeLocation", "")

        If Utilities.GetDorvenoConfigBooleanValue("LimitSchedulers", "0") Then
            ASPxchkLimitSchedulers.Checked = True
        Else
            ASPxchkLimitSchedulers.Checked = False
        End If

        spinLookback.Value = Utilities.GetDorvenoConfigStringValue("ScheduleMissedJobsDuration", "10")
        ASPxtxtScheduleErrorEmail.Text = Utilities.GetDorvenoConfigStringValue("ScheduleErrorEmail", "")
        ' Any stored value other than "on" selects the "off" item.
        If Utilities.GetDorvenoConfigStringValue("CleanupUtility", "on") = "on" Then
            ASPxrdoNightlyCleanup.Items.FindByValue("on").Selected = True
        Else
            ASPxrdoNightlyCleanup.Items.FindByValue("off").Selected = True
        End If

        ' The default string is used only when the key is missing; if the stored text does not
        ' parse as a date, the time editor keeps its markup value.
        Dim UtilityTime As Object = Utilities.GetDorvenoConfigStringValue("CleanupUtilityTime", "1/1/0100 12:58 AM")
        If IsDate(UtilityTime) Then
            ASPxtimeNightlyCleanup.DateTime = CDate(UtilityTime)
        End If

        ' The checkbox is filled through Utilities.IsTraceLogOn, while Save writes the TraceLog
        ' key; the scheduler log reads its SchedulerTraceLog key directly.
        ASPxchkEnableTraceLog.Checked = Utilities.IsTraceLogOn()

        ASPxchkEnableSchedulerLog.Checked = Utilities.GetDorvenoConfigBooleanValue("SchedulerTraceLog", "0")

        Dim _FTPLog As String = Utilities.GetDorvenoConfigStringValue("SchedulerFTPLogType", "off")
        Dim _Item As ListEditItem
        ' A stored value with no matching item is ignored, unlike the history type and print
        ' method lists, which select the found item directly.
        _Item = ASPxcboFTPLog.Items.FindByValue(_FTPLog)


        If _Item IsNot Nothing Then
            _Item.Selected = True
        End If

        ASPxtxtProductKey.Text = RSC.ProductKey

    End Sub

    ''' <summary>
    ''' Binds a new EVSATOStyleSheetCollection to the dropdown, then selects the item whose value
    ''' matches SelectedStyle. With no match, the dropdown falls back to its first item, which Save
    ''' would then store as the default stylesheet.
    ''' </summary>
    Private Sub PopulateStyleList(ByVal SelectedStyle As String)
        Dim ss As New EVSATOStyleSheetCollection

        ddlDefaultStyleSheet.DataSource = ss
        ddlDefaultStyleSheet.DataBind()

        Dim li As ListItem
        li = ddlDefaultStyleSheet.Items.FindByValue(SelectedStyle)
        If Not li Is Nothing Then
            li.Selected = True
        End If
    End Sub
    ''' <summary>
    ''' Reads the four required-field flags from a new PublishingConstants instance, the same
    ''' properties Save sets before calling UpdateDb.
    ''' </summary>
    Private Sub PopulatePublishingControls()
        Dim PublishingOptions As New PublishingConstants

        'Required fields
        chkRequireTitle.Checked = PublishingOptions.TitleIsRequired
        chkRequireDescription.Checked = PublishingOptions.DescriptionIsRequired
        chkRequireAuthor.Checked = PublishingOptions.AuthorIsRequired
        chkRequireAuthorContact.Checked = PublishingOptions.AuthorContactIsRequired
    End Sub


    ''' <summary>
    ''' Encrypts every user password, then each non-blank database password and connection string,
    ''' writing each result back by ID. User passwords are converted without a blank check, unlike
    ''' the database fields. Save calls this only when the encryption checkbox changes to on, so
    ''' each value is encrypted once per change.
    ''' </summary>
    Private Shared Sub EncryptAllData()
        Dim strNewValue As String = ""
        Dim ListOfUsers As List(Of FenreNix.User) = FenreNix.User.GetAllUsers(0)
        For Each ActiveUser As FenreNix.User In ListOfUsers
            strNewValue = Dorveno.Common.Crypto.EncryptData(ActiveUser.Password)
            FenreNix.User.UpdatePassword(strNewValue, ActiveUser.ID)
        Next
        FenreNix.RSBase.PurgeCache("user")

        Dim ListOfDBs As List(Of DataConnection) = DataConnection.GetDatabaseConnections(0)
        Dim strNewString As String = ""
        For Each ActiveDB As DataConnection In ListOfDBs
            ' Nothing and whitespace-only values are skipped and stay as stored.
            If Not ActiveDB.Password Is Nothing AndAlso ActiveDB.Password.Trim.Length > 0 Then
                strNewValue = Dorveno.Common.Crypto.EncryptData(ActiveDB.Password)
                DataConnection.UpdateDatabaseConnectionPassword(ActiveDB.ID, strNewValue)
            End If
            If Not ActiveDB.ConnectString Is Nothing AndAlso ActiveDB.ConnectString.Trim.Length > 0 Then
                strNewString = Dorveno.Common.Crypto.EncryptData(ActiveDB.ConnectString)
                DataConnection.UpdateDatabaseConnectionString(ActiveDB.ID, strNewString)

            End If
        Next

    End Sub

    ''' <summary>
    ''' Works like EncryptAllData but calls DecryptData, and Save calls it only when the checkbox
    ''' changes to off. At that point each value is expected to hold what EncryptAllData wrote when
    ''' encryption was turned on.
    ''' </summary>
    Private Shared Sub DecryptAllData()
        Dim strNewValue As String = ""
        Dim ListOfUsers As List(Of FenreNix.User) = FenreNix.User.GetAllUsers(0)
        For Each ActiveUser As FenreNix.User In ListOfUsers
            strNewValue = Dorveno.Common.Crypto.DecryptData(ActiveUser.Password)
            FenreNix.User.UpdatePassword(strNewValue, ActiveUser.ID)
        Next
        FenreNix.RSBase.PurgeCache("user")

        Dim ListOfDBs As List(Of DataConnection) = DataConnection.GetDatabaseConnections(0)
        Dim strNewString As String = ""
        For Each ActiveDB As DataConnection In ListOfDBs
            If Not ActiveDB.Password Is Nothing AndAlso ActiveDB.Password.Trim.Length > 0 Then
                strNewValue = Dorveno.Common.Crypto.DecryptData(ActiveDB.Password)
                DataConnection.UpdateDatabaseConnectionPassword(ActiveDB.ID, strNewValue)
            End If
            If Not ActiveDB.ConnectString Is Nothing AndAlso ActiveDB.ConnectString.Trim.Length > 0 Then
                strNewString = Dorveno.Common.Crypto.DecryptData(ActiveDB.ConnectString)
                DataConnection.UpdateDatabaseConnectionString(ActiveDB.ID, strNewString)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Server validation that fails only on an empty value; whitespace-only text passes because
    ''' Length is checked without trimming.
    ''' </summary>
    Protected Sub ValidateHyperLink(ByVal Sender As System.Object, ByVal Args As System.Web.UI.WebControls.ServerValidateEventArgs)
        If Args.Value.Length = 0 Then
            Args.IsValid = False
        Else
            Args.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Same rule as ValidateHyperLink: only an empty value is invalid, and whitespace-only text
    ''' passes.
    ''' </summary>
    Protected Sub ValidateLinkDescription(ByVal Sender As System.Object, ByVal Args As System.Web.UI.WebControls.ServerValidateEventArgs)
        If Args.Value.Length = 0 Then
            Args.IsValid = False
        Else
            Args.IsValid = True
        End If
    End Sub

End Class
