''' <summary>
''' User control whose load and close-button handlers are both empty.
''' </summary>
Public Class CRViewerControl
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Protected Sub btnCloseReport_Click(sender As Object, e As EventArgs) Handles btnCloseReport.Click

    End Sub
End Class
