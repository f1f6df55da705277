Imports DevExpress.Web
Imports DevExpress.Web.Data

Public Class TrustedSystems
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim reportAppName As String = FenreNix.ReportConstant.GetReportConstantProductName()

        If reportAppName.Trim.Length > 0 Then
            Me.Page.Title = reportAppName & " :: " & Me.Page.Title
        End If

        Dim usr As FenreNix.User = DorvenoWeb.CommonWeb.GetUserFromSession()

        ' The TypeOf test is also False when usr is Nothing, so a missing session user goes to
        ' sign-on.
        If TypeOf usr Is FenreNix.User AndAlso usr.HasBeenAuthenticated Then

            ' Only super users and administrators may stay; anyone else goes to the error page
            ' with code 022, their login and this page's name in the query string.
            If (Not usr.IsSuperUser AndAlso Not usr.IsAdministrator) Then
                Response.Redirect("ApplicationError.aspx?Error=022&User=" & usr.UserLogin & "&Page=TrustedSystems.aspx")
                Exit Sub
            End If

        Else
            ' Passing True ends the response, so nothing after the redirect runs.
            Response.Redirect("Signon.aspx", True)
        End If

    End Sub

    Private Sub grdTrustedSystems_RowValidating(sender As Object, e As ASPxDataValidationEventArgs) Handles grdTrustedSystems.RowValidating
        ' The duplicate-name check runs only for new rows; edits of existing rows skip it.
        If Me.grdTrustedSystems.IsNewRowEditing Then
            If FenreNix.TrustedSystems.DoesTrustedSystemExists(e.NewValues("SystemName").ToString) Then
                AddError(e.Errors, Me.grdTrustedSystems.Columns("SystemName"), "System Name Already Exists")
            End If

            ' A row-level message is set only when some field error exists and no row message was
            ' set already.
            If String.IsNullOrEmpty(e.RowError) AndAlso e.Errors.Count > 0 Then
                e.RowError = "Please correct any errors."
            End If

        End If
    End Sub

    Private Sub grdTrustedSystems_StartRowEditing(sender As Object, e As ASPxStartRowEditingEventArgs) Handles grdTrustedSystems.StartRowEditing
        If Me.grdTrustedSystems.IsNewRowEditing Then
            ' DoRowValidation raises RowValidating for the new row, so its checks run as soon as
            ' the edit form opens.
            Me.grdTrustedSystems.DoRowValidation()

        End If
    End Sub

    Private Sub grdTrustedSystems_CellEditorInitialize(sender As Object, e As ASPxGridViewEditorEventArgs) Handles grdTrustedSystems.CellEditorInitialize
        ' With Dynamic display, an editor's validation text takes up layout space only while it is
        ' shown.
        CType(e.Editor, ASPxEdit).ValidationSettings.Display = Display.Dynamic

    End Sub


    ''' <summary>
    ''' The first error recorded for a column is kept; later messages for the same column are
    ''' ignored rather than overwriting it.
    ''' </summary>
    Private Sub AddError(ByVal errors As Dictionary(Of GridViewColumn, String), ByVal Column As GridViewColumn, ByVal errorText As String)
        If errors.ContainsKey(Column) Then

            Return
        End If
        errors(Column) = errorText
    End Sub

    Protected Sub grdTrustedUsers_BeforePerformDataSelect(sender As Object, e As EventArgs)
        ' Each time the detail grid is about to fetch data, its master row key is stored in
        ' session as SystemName, replacing any earlier value.
        Session.Add("SystemName", TryCast(sender, ASPxGridView).GetMasterRowKeyValue())
    End Sub

End Class
