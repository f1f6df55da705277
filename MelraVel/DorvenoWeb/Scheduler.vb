' Starts two timers that call the daily and hourly jobs at once, then every 24 hours and every
' hour.
Imports System.Threading

Namespace DorvenoWeb
Public NotInheritable Class Scheduler

    ''' <summary>
    ''' Shared fields keep the timers referenced, so they are not collected and keep firing.
    ''' </summary>
    Private Shared _dailyTimer As Timer
    Private Shared _hourlyTimer As Timer

    Public Sub Scheduler_Start()

        Dim cbDailyTimer As New TimerCallback(AddressOf Jobs.DailyJob)
        _dailyTimer = New Timer(cbDailyTimer, Nothing, TimeSpan.Zero, TimeSpan.FromHours(24))

        Dim cbHourlyTimer As New TimerCallback(AddressOf Jobs.HourlyJob)
        _hourlyTimer = New Timer(cbHourlyTimer, Nothing, TimeSpan.Zero, TimeSpan.FromHours(1))

    End Sub

End Class
End Namespace
