Imports DevExpress.Web

Partial Public Class Home
  Inherits RSBasePage

#Region "Excel tab click events"

  ''' <summary>
  ''' Closing the Excel tab resets the tab at fixed index 9 to its placeholder caption, hides it on
  ''' the client and switches back to the first tab.
  ''' </summary>
  Private Sub aspxbtnCloseExcel1_Click(sender As Object, e As EventArgs) Handles aspxbtnCloseExcel1.Click
    Try
      ASPxPageControl1.TabPages(9).Text = "Empty Excel 1"
      ASPxPageControl1.TabPages(9).ClientVisible = False
      ASPxPageControl1.ActiveTabIndex = 0
    Catch ex As Exception
      ' Errors are only logged to the trace log and not rethrown, so the user gets no error
      ' message if the tab update fails.
      Dorveno.RSCommon.CreateTraceLogEntry(ex, "Home.aspxbtnCloseExcel1", "Error in aspxbtnCloseExcel1_Click")
    End Try
  End Sub

#End Region

#Region "Word tab click events"

  ''' <summary>
  ''' This mirrors the Excel close handler for the Word tab at fixed index 10.
  ''' </summary>
  Private Sub aspxbtnCloseWord_Click(sender As Object, e As EventArgs) Handles aspxbtnCloseWord.Click
    Try
      ASPxPageControl1.TabPages(10).Text = "Empty Word 1"
      ASPxPageControl1.TabPages(10).ClientVisible = False
      ASPxPageControl1.ActiveTabIndex = 0
    Catch ex As Exception
      Dorveno.RSCommon.CreateTraceLogEntry(ex, "Home.aspxbtnCloseWord1", "Error in aspxbtnCloseWord1_Click")
    End Try
  End Sub

#End Region

#Region "Callback events"

  Private Sub callbackPanel_Callback(sender As Object, e As CallbackEventArgsBase) Handles callbackPanel.Callback
  End Sub

#End Region

End Class
