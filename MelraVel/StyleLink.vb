''' <summary>
''' Links the site's default style sheet (ReportConstants.DefaultStyleSheet, a file of the Style
''' folder) into the page head.
''' </summary>
Public Class StyleLink
    Inherits Control

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        Dim styleSheet As String = FenreNix.ReportConstant.GetReportConstant().DefaultStyleSheet
        If Not String.IsNullOrEmpty(styleSheet) Then
            writer.Write("<link rel=""stylesheet"" type=""text/css"" href=""{0}"" />", HttpUtility.HtmlAttributeEncode(ResolveUrl("~/Style/" & styleSheet)))
        End If
    End Sub

End Class
