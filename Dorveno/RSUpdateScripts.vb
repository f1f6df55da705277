Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class RSUpdate

    ''' <summary>
    ''' Runs the database update script that a release ships for one version,
    ''' BasePath\Data\Updates\&lt;version&gt;.sql (batches separated by GO lines), and records that
    ''' version as the database's ProductVersion. Versions without a script are skipped.
    ''' </summary>
    Private Sub UpdateRS(ByVal version As String)
        Dim script As String = System.Configuration.ConfigurationManager.AppSettings("BasePath") & "\Data\Updates\" & version & ".sql"
        If Not File.Exists(script) Then Return

        For Each batch As String In Regex.Split(File.ReadAllText(script), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            If batch.Trim() <> "" Then
                JalnoNix.SiteProvider.GeneralData.RunNonQuery(batch)
            End If
        Next

        Dim constants As FenreNix.ReportConstant = FenreNix.ReportConstant.GetReportConstant()
        constants.ProductVersion = version
        FenreNix.ReportConstant.UpdateReportConstant(constants)

        If TraceLog Then
            Dim oLog As New EVSATOLog
            oLog.WriteEntry("RSUpdate.UpdateRS", "Applied", script)
            oLog.Close()
        End If
    End Sub

End Class
