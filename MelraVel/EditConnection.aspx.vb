Imports DevExpress.Web
Imports FenreNix
Imports Dorveno.RSCommon
Public Class EditConnection
    Inherits System.Web.UI.Page

#Region "Page Load"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim strProduct As String

        strProduct = FenreNix.ReportConstant.GetReportConstantProductName()

        If strProduct.Trim.Length > 0 Then
            Page.Title = strProduct & " :: " & Page.Title
        End If

        'Make sure the user is a super user or an administrator
        Dim myRSUser As User = CType(Session("RSUser"), User)
        If myRSUser Is Nothing Then
            'No logged-in user, send them to an error page
            Response.Redirect("ApplicationError.aspx?Error=022" & "&Page=" & "EditConnection.aspx")
            Return
        End If
        ' Only super users and administrators may continue. Everyone else is redirected to the
        ' error page.
        If myRSUser.IsSuperUser = False Then
            If myRSUser.IsAdministrator = False Then
                'Send them to an error page
                Response.Redirect("ApplicationError.aspx?Error=022" & "&User=" & myRSUser.UserLogin & "&Page=" & "EditConnection.aspx")
            End If
        End If

        'Find out if this is a edit or an add
        Dim strMode As String
        strMode = Request.QueryString("Mode")

        ' With no Mode in the query string the page edits an existing connection ("C"). Any other
        ' value means add. The OK handler repeats this rule, so both must stay in step.
        If strMode = Nothing Then
            strMode = "C"
        End If

        ' Fill the controls only on first load so a postback does not overwrite what the user
        ' typed.
        If Page.IsPostBack = False Then
            If strMode = "C" Then
                'This is an edit
                'Populate the controls
                PopulateControls()
            Else
                'This is an add
                'Set defaults
                SetDefaultsForAdd()
            End If
        End If
    End Sub


#End Region

#Region "Populate The Controls"

    Private Sub PopulateControls()

        Dim connection As FenreNix.DataConnection
        Dim connectionID As Integer

        'We want to edit this connection
        connectionID = CInt(Request.QueryString("ConnectionID"))

        'Retrieve it from the DB
        connection = DataConnection.GetDatabaseConnectionByID(connectionID)

        'Connection type drop down
        Dim li As ListEditItem = cboConnectionType.Items.FindByValue(connection.ConnectionType)
        If li IsNot Nothing Then
            li.Selected = True
        End If

        'Server Name
        ASPxTxtServerName.Text = connection.ServerName

        'Database Name
        ASPxTxtDatabaseName.Text = connection.DatabaseName

        'Data Source drop down
        Dim ds As ListEditItem = cboDataSource.Items.FindByValue(connection.DatabaseType)
        If ds IsNot Nothing Then
            ds.Selected = True
        End If

        'User ID
        ASPxTxtUserID.Text = connection.UserID

        'If connection string is not empty we show it at this stage because user may want to change the connection details to override it
        ASPxTxtConnectionString.Text = connection.ConnectString

        'Use New server checkbox
        ASPxchkUseNewServer.Checked = connection.UseNewServer

        'New Servername Text
        ASPxTxtNewServerName.Text = connection.NewServerName

        'New DatabaseName Text
        ASPxTxtNewDatabaseName.Text = connection.NewDatabaseName


    End Sub

#End Region

#Region "Set Defaults For Add"

    Private Sub SetDefaultsForAdd()
        'Connection Type
        Dim li As ListEditItem = cboConnectionType.Items.FindByValue("CrystalReport")
        If li IsNot Nothing Then
            li.Selected = True
        End If

    End Sub

#End Region

#Region "Set UP Table"


    Private Sub SetUpTable(ByVal connectionType As String)

    End Sub

#End Region


#Region "Cancel Button"

    Private Sub ASPxbtnCancel_Click(sender As Object, e As EventArgs) Handles ASPxbtnCancel.Click
        'Return to the connections screen
        Response.Redirect("Connections.aspx")
    End Sub

#End Region

#Region "Ok Button"

    Private Sub ASPxbtnOk_Click(sender As Object, e As EventArgs) Handles ASPxbtnOk.Click

        'Find out if this is an edit or add
        Dim strMode As String
        strMode = Request.QueryString("Mode")

        If strMode = Nothing Then
            strMode = "C"
        End If

        Dim connection As New DataConnection

        If strMode = "C" Then
            'Edit mode
            'Retrieve the connection
            connection = DataConnection.GetDatabaseConnectionByID(CInt(Request.QueryString("ConnectionID")))
        Else
            ' In add mode a new connection is built from the form rather than loaded by
            ' ConnectionID.
            Dim strConnectionType As String = cboConnectionType.SelectedItem.Value.ToString
            Dim strDatabaseName As String = ASPxTxtDatabaseName.Text.Trim


            'Make sure a connection of this name does not exist
            If DataConnection.DatabaseConnectionExistsInDB(strConnectionType, ASPxTxtServerName.Text.Trim, strDatabaseName) = True Then
                'Duplicate Connection Error
                Exit Sub
            End If

        End If

        'Connection type drop down
        connection.ConnectionType = cboConnectionType.SelectedItem.Value.ToString

        'Server Name
        connection.ServerName = ASPxTxtServerName.Text.Trim

        'User ID
        connection.UserID = ASPxTxtUserID.Text.Trim

        ' A blank password leaves the password untouched. In edit mode that keeps the stored
        ' value, and since the form never shows the saved password, leaving it blank means "keep
        ' it".
        If ASPxTxtPassword.Text.Trim.Length > 0 Then
            If IsEncryptPasswordsOn() = True Then
                connection.Password = Dorveno.Common.Crypto.EncryptData(ASPxTxtPassword.Text.Trim)
            Else
                connection.Password = ASPxTxtPassword.Text.Trim
            End If
        End If

        'Database Name
        connection.DatabaseName = ASPxTxtDatabaseName.Text.Trim

        ' A data source is kept only for "PickList" connections. Every other type stores an empty
        ' string.
        If cboConnectionType.SelectedItem.Value.ToString = "PickList" Then
            'Data Source drop down
            connection.DatabaseType = cboDataSource.SelectedItem.Value.ToString
        Else
            connection.DatabaseType = String.Empty
        End If

        'Connection string
        If ASPxTxtConnectionString.Text.Trim.Length > 0 Then
            If IsEncryptPasswordsOn() = True Then
                ' The connection string is encrypted under the same setting as the password.
                connection.ConnectString = Dorveno.Common.Crypto.EncryptData(ASPxTxtConnectionString.Text.Trim)
            Else
                connection.ConnectString = ASPxTxtConnectionString.Text.Trim
            End If
        Else
            ' Unlike the password, a blank connection string clears the saved one.
            connection.ConnectString = ""
        End If


        'Use New server checkbox
        connection.UseNewServer = ASPxchkUseNewServer.Checked

        'New Servername Text
        connection.NewServerName = ASPxTxtNewServerName.Text.Trim

        'New DatabaseName Text
        connection.NewDatabaseName = ASPxTxtNewDatabaseName.Text.Trim

        If strMode = "C" Then
            'Edit mode
            'Save the connection to the database
            With connection
                ' The ID comes from the record loaded by ConnectionID, so the update targets that
                ' row.
                DataConnection.UpdateDatabaseConnection(.ID, .ServerName, .DatabaseName, .UserID, .Password, .DatabaseType, .ConnectionType, .ConnectString, .UseNewServer, .NewServerName, .NewDatabaseName)
            End With
        Else
            With connection
                DataConnection.InsertDatabaseConnection(.ServerName, .DatabaseName, .UserID, .Password, .DatabaseType, .ConnectionType, .ConnectString, .UseNewServer, .NewServerName, .NewDatabaseName)
            End With
        End If

        'Return to the connections screen
        Response.Redirect("Connections.aspx")

    End Sub

#End Region

End Class
