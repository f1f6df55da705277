' Shared TimerCallback-compatible methods that the scheduler's timers call, each receiving the
' timer's state object, which is Nothing here.
Imports System.Web

Namespace DorvenoWeb
Public NotInheritable Class Jobs

    Shared Sub DailyJob(ByVal state As Object)
    End Sub

    Shared Sub HourlyJob(ByVal state As Object)
    End Sub

    Shared Sub MinuteJob(ByVal state As Object)
    End Sub

End Class
End Namespace
