Imports FenreNix
Imports System.Web.UI

''' <summary>
''' Helpers shared by the portal's web forms.
''' </summary>
Public Class WebUIHelper

    Public Shared Sub SetFocus(ByVal FocusControl As Control)
        'Created to attempt to get some sort of common code for setting the focus of a web form to a field.

        Dim sbScript As New System.Text.StringBuilder

        ' ClientID is used because the rendered element id can differ from the server ID inside
        ' naming containers.
        Dim lCtrlName As String = FocusControl.ClientID
        Dim lCtrlType As Type = FocusControl.GetType()

        sbScript.Append("<script language='javascript'>")
        sbScript.Append("document.getElementById('")
        sbScript.Append(lCtrlName)
        sbScript.Append("').focus();")
        sbScript.Append("</script>")

        ' The script is keyed by control type and "setFocus". A later call in the same request
        ' with the same type is ignored, so the first one wins.
        FocusControl.Page.ClientScript.RegisterStartupScript(lCtrlType, "setFocus", sbScript.ToString())


    End Sub

End Class
