' Gives the Home page an empty constructor and a fresh user object per instance.
Imports System.Linq
Imports System.IO
Imports DevExpress.XtraReports.UI
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Home : Inherits RSBasePage

    Public Sub New()
    End Sub

    Private _objUser As New FenreNix.User

End Class
