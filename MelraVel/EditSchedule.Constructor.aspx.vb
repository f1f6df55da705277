Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DevExpress.Web

Partial Public Class EditSchedule
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' ASP.NET creates the page through a public parameterless constructor, so this one must keep
    ''' that signature.
    ''' </summary>
    Public Sub New()
    End Sub

    ' Job ID

    ' Description

    ' Output Format

    ' Excel Export Options

    ' CSV Export Options

    ' PDF Export Options



End Class
