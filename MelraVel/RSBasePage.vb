''' <summary>
''' Page base class deriving from the ASP.NET Page, adding no members itself.
''' </summary>
Public Class RSBasePage
    Inherits System.Web.UI.Page
End Class
