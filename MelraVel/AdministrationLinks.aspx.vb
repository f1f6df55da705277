''' <summary>
''' Prefixes the page title with the trimmed configured product name and shows it in a label; a
''' blank name leaves both untouched.
''' </summary>
Public Class AdministrationLinks
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim productName As String = FenreNix.ReportConstant.GetReportConstantProductName
        If (productName.Trim.Length > 0) Then
            Me.Page.Title = productName.Trim & " :: " & Me.Page.Title
            lblProductName.Text = productName.Trim & "."
        End If

    End Sub
End Class
