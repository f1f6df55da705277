Option Strict On
Option Explicit On


Partial Public Class Scheduler

    '''<summary>
    '''lblScheduledJob control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblScheduledJob As Global.DevExpress.Web.ASPxLabel
End Class
