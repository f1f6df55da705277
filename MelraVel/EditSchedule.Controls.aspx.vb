Imports DevExpress.Web
Imports System.Web.UI.WebControls
Imports System.Web

Partial Public Class EditSchedule
    Inherits System.Web.UI.Page

#Region "Controls"

    'Tab: Schedule Frequency
    '-----------------------

    'Tab: External Params
    '----------------------

#End Region

End Class
