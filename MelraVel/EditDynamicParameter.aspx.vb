Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports FenreNix
Imports Dorveno.Common

''' <summary>
''' Lets a super user, administrator or publisher create or edit a dynamic parameter, which links a
''' report parameter to a lookup SQL query run against a chosen data connection. On the first
''' request, the Mode query value chooses add ("A", which reads ReportId) or change ("C", the
''' default, which reads ParameterId). Both modes fill the parameter dropdown from the report file
''' and the connection dropdown from the pick-list connections. The hidden report ID field carries
''' the report across postbacks, so the OK handler can save and all exits can build the return URL.
''' The test button runs the typed SQL with sample user IDs filled in and shows the rows in a
''' preview dropdown.
''' </summary>
Public Class EditDynamicParameter
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Replaced from the session on each load; its login is written to the trace and error logs.
    ''' </summary>
    Private _rsUser As New FenreNix.User
    Private _reportConstants As New FenreNix.ReportConstant

#Region " Web Form Designer Generated Code "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Read User Information from Session
        If Not Session("RSUser") Is Nothing Then
            _rsUser = CType(Session("RSUser"), FenreNix.User)

            'Check for Super User
            If Not _rsUser.IsSuperUser AndAlso Not _rsUser.IsAdministrator AndAlso Not _rsUser.IsPublisher Then
                ' A user with none of the three roles is sent to the error page, and Redirect ends
                ' the response, so nothing below runs.
                Response.Redirect("ApplicationError.aspx?Error=020&Page=EditDynamicParameter.aspx")
            End If
        Else
            'Kicks them out of the system if they do not have a session
            Response.Redirect("Signon.aspx", True)
        End If

        _reportConstants = FenreNix.ReportConstant.GetReportConstant
        If _reportConstants.ProductName.Trim.Length > 0 Then
            ' The title gets a prefix only when the product name is not blank, for example "Name
            ' :: Edit Parameter".
            Page.Title = _reportConstants.ProductName & " :: " & Page.Title
        End If


        ' Controls are filled only on the first request, so the user's choices are not overwritten
        ' before the button handlers read them.
        If Not Page.IsPostBack Then

            Dim strMode As String = Request.QueryString("Mode")
            ' A missing Mode means change; any value other than A or C leaves the controls empty
            ' here.
            If strMode = Nothing Then strMode = "C"

            Select Case strMode
                Case "A"

                    'Collect passed values
                    hiddenReportID.Value = Request.QueryString("ReportId")
                    ' ReportId must be an integer, or the conversion throws.
                    Dim MyReport As Document = Document.GetDocumentByID(CType(Request.QueryString("ReportId"), Integer))
                    ctlFolder.InnerHtml = MyReport.Folder.FolderName
                    ctlReport.InnerHtml = MyReport.FileName

                    SetDefaultsForAdd(MyReport)

                Case "C"
                    PopulateControls()
            End Select
        End If

    End Sub

#End Region

#Region "Populate Data"
    ''' <summary>
    ''' Change mode loads the stored parameter and fills the labels, the SQL box and both dropdowns,
    ''' with the stored values preselected. If the report is not found, only the hidden report ID is
    ''' set.
    ''' </summary>
    Private Sub PopulateControls()

        'Load Dynamic Object with existing data
        Dim DynamicParameter As DynamicParameter = DynamicParameter.GetDynamicParameterByID(CType(Request.QueryString("ParameterId"), Integer))

        'Collect passed values
        hiddenReportID.Value = DynamicParameter.ReportID.ToString

        Dim MyReport As Document = Document.GetDocumentByID(DynamicParameter.ReportID)
        If MyReport Is Nothing Then
        Else
            ctlFolder.InnerHtml = MyReport.Folder.FolderName
            ctlReport.InnerHtml = MyReport.FileName
            txtSQL.Text = DynamicParameter.LookupSQL

            PopulateCrystalParameterList(MyReport, DynamicParameter.ParameterName)
            PopulateDataSourceList(DynamicParameter.ConnectionID.ToString)

        End If
    End Sub

    Private Sub SetDefaultsForAdd(ByVal MyReport As Document)
        PopulateCrystalParameterList(MyReport)
        PopulateDataSourceList()
    End Sub

    ''' <summary>
    ''' Loads the report from a temporary copy and lists each parameter that is not boolean, date or
    ''' date-time. On any failure, it logs the file and the exception and disables OK, so nothing
    ''' can be saved without a parameter list.
    ''' </summary>
    Private Sub PopulateCrystalParameterList(ByVal MyReport As Document)

        Dim crReportDocument As New ReportDocument()

        Try

            If Dorveno.Common.Utilities.IsTraceLogOn Then
                Dim MyLog As New Log(_rsUser.UserLogin, _reportConstants.ProductName, "")
                MyLog.WriteComment("Open Crystal file to get report parameters")
                MyLog.WriteEntry("EditDynamicParameters.aspx.PopulateCrystalParameterList()", "Open File", MyReport.FilePath)
                MyLog.Close()
            End If

            crReportDocument.Load(MyReport.FilePath, OpenReportMethod.OpenReportByTempCopy)


            For Each crParameterFieldDefinition As ParameterFieldDefinition In crReportDocument.DataDefinition.ParameterFields
                Select Case crParameterFieldDefinition.ParameterValueKind
                    ' This empty case leaves these kinds out of the list.
                    Case ParameterValueKind.BooleanParameter, ParameterValueKind.DateParameter, ParameterValueKind.DateTimeParameter
                    Case Else
                        ddlParameterList.Items.Add(crParameterFieldDefinition.Name)
                End Select
            Next

        Catch objException As Exception

            Dim MyLog As New Log(_rsUser.UserLogin, _reportConstants.ProductName, "")
            MyLog.WriteComment("Unable to get Crystal Report parameters")
            MyLog.WriteEntry("EditDynamicParameters.aspx.PopulateCrystalParameterList()", "Open File", MyReport.FilePath)
            MyLog.WriteEntry("EditDynamicParameters.aspx.PopulateCrystalParameterList()", "Exception", objException.Message)
            MyLog.WriteEntry("EditDynamicParameters.aspx.PopulateCrystalParameterList()", "StackTrace", objException.StackTrace)
            MyLog.Close()
            btnOK.Enabled = False

        Finally

            ' Runs whether loading failed or not: it closes and disposes the report document, then
            ' forces a collection.
            If Not crReportDocument Is Nothing Then

                crReportDocument.Close()
                crReportDocument.Dispose()

            End If

            ' Make sure the garbage collector releases
            ' the memory that was allocated
            System.GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the list, then selects the stored name. If the report no longer has that parameter, no
    ''' stored choice is marked.
    ''' </summary>
    Private Sub PopulateCrystalParameterList(ByVal MyReport As Document, ByVal CurrentParameterName As String)
        PopulateCrystalParameterList(MyReport)
        Dim itmSelected As ListItem = ddlParameterList.Items.FindByValue(CurrentParameterName)
        If itmSelected Is Nothing Then
        Else
            itmSelected.Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Item values are what the OK and test handlers parse as integer connection IDs.
    ''' </summary>
    Private Sub PopulateDataSourceList()
        Dim MyDataConnections As List(Of DataConnection) = FenreNix.DataConnection.GetPickListConnections

        ddlServerName.DataSource = MyDataConnections
        ddlServerName.DataBind()
    End Sub

    ''' <summary>
    ''' Takes the connection ID as text because list items are matched by their string value.
    ''' </summary>
    Private Sub PopulateDataSourceList(ByVal connectionID As String)
        PopulateDataSourceList()
        Dim itmSelected As ListItem = ddlServerName.Items.FindByValue(connectionID)
        If itmSelected Is Nothing Then
        Else
            itmSelected.Selected = True
        End If
    End Sub

    Private Function GetReturnURL() As String
        Dim ReportId As String = hiddenReportID.Value
        ' For a hidden value of 42, this gives
        ' "EditPublishedReport.aspx?Mode=C&Tab=4&ReportId=42&nodeValue=D42".
        Return "EditPublishedReport.aspx?Mode=C&Tab=4&ReportId=" & ReportId & "&nodeValue=D" & ReportId
    End Function

#End Region

#Region "Page Level Button Events"
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

        If Page.IsValid Then

            ' Mode is read again from the query string, which stays on the URL across postbacks,
            ' so insert or update matches the mode the page opened in.
            Dim strMode As String = Request.QueryString("Mode")
            If strMode = Nothing Then strMode = "C"

            Dim MyDynamicParameter As New DynamicParameter
            MyDynamicParameter.ReportID = CType(hiddenReportID.Value, Integer)
            MyDynamicParameter.ConnectionID = CType(ddlServerName.SelectedItem.Value, Integer)
            MyDynamicParameter.ParameterName = ddlParameterList.SelectedItem.Value
            MyDynamicParameter.LookupSQL = txtSQL.Text

            Select Case strMode
                Case "C"
                    ' Only change mode sets the ID, taken from the query string; an insert leaves
                    ' it unset.
                    MyDynamicParameter.ID = CType(Request.QueryString("ParameterId"), Integer)
                    DynamicParameter.UpdateDynamicParameter(MyDynamicParameter)

                Case Else
                    ' Any mode other than C, including A, inserts a new record.
                    DynamicParameter.InsertDynamicParameter(MyDynamicParameter)

            End Select
            ' Runs only after a save, returning to the report's editor page.
            Response.Redirect(GetReturnURL)
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Response.Redirect(GetReturnURL)
    End Sub

    Private Sub btnTestPickList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestPickList.Click
        Dim MyDataSet As DataSet = Nothing
        Dim MyDynamicParameter As New DynamicParameter
        Try

            ' Set first, because ProviderType and ConnectString are read from this object
            ' afterward.
            MyDynamicParameter.ConnectionID = CType(ddlServerName.SelectedItem.Value, Integer)
            ' Clears an earlier test error before the new run.
            ctlTestError.InnerHtml = "&nbsp;"

            If Dorveno.RSCommon.IsTraceLogOn Then
                Dim MyLog As New EVSATOLog()
                MyLog.WriteComment("Starting Dynamic Parameter Test")

                MyLog.WriteEntry("MyDynamicParameter.GetConnectString()", "ProviderType", MyDynamicParameter.ProviderType)
                MyLog.Close()
            End If

            'Load the SQL Command into a physical object
            Dim strSQL As String = CheckForUserID()

            'Create the connection to the database
            If MyDynamicParameter.ProviderType = "OLEDB" Then
                ' The provider type string selects the data-access call: OLEDB, SQLServer or ODBC.
                ' Other values leave MyDataSet empty, so the binding below throws and the catch
                ' reports it.
                MyDataSet = GeneralSQL.GetDataSetOleDb(MyDynamicParameter.ConnectString, strSQL)

            ElseIf MyDynamicParameter.ProviderType = "SQLServer" Then
                MyDataSet = GeneralSQL.GetDataSet(MyDynamicParameter.ConnectString, strSQL)

            ElseIf MyDynamicParameter.ProviderType = "ODBC" Then
                MyDataSet = GeneralSQL.GetDataSetODBC(MyDynamicParameter.ConnectString, strSQL)
            End If

            'Call the procedure to populate the dropdown list.
            ddlTestPickList.DataSource = MyDataSet.Tables(0)
            ' Only the first table of the result is shown.
            ddlTestPickList.DataBind()

        Catch ex As Exception
            ' Shows the message on the page and logs the SQL as typed, before the user ID values
            ' are filled in.
            ctlTestError.InnerHtml = ex.Message
            Dim MyLog As New EVSATOLog
            MyLog.WriteEntry("btnTestPickList_Click()", "SQL", txtSQL.Text)
            MyLog.WriteEntry("btnTestPickList_Click()", "Exception", ex.Message)
            MyLog.WriteEntry("btnTestPickList_Click()", "StackTrace", ex.StackTrace)
            MyLog.Close()
        End Try

    End Sub

    Private Function CheckForUserID() As String
        Return txtSQL.Text.Replace("@UserID5", txtTestUserID5.Text) _
                 .Replace("@UserID4", txtTestUserID4.Text) _
                 .Replace("@UserID3", txtTestUserID3.Text) _
                 .Replace("@UserID2", txtTestUserID2.Text) _
                 .Replace("@UserID", txtTestUserID.Text)

    End Function

#End Region

End Class
