''' <summary>
''' User control with an empty load handler and no other code.
''' </summary>
Public Class CRWebViewer
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

End Class
