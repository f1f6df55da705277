Imports FenreNix
Imports System.Data.SqlClient
Imports DevExpress.Web
Imports DevExpress.XtraReports.UI
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Text.RegularExpressions
Imports Telerik.Web.UI

Partial Public Class EditSchedule
    Inherits System.Web.UI.Page

#Region " Private Methods "

    ''' <summary>
    ''' Binds the combo to the list from DataConnection.GetPickListConnections, then selects the
    ''' first item whose value equals connectionID. The default of 0, or any negative value, skips
    ''' the search, so the combo's current selection is left as it is after binding.
    ''' </summary>
    Private Sub PopulateEmailDataConnections(Optional ByVal connectionID As Integer = 0)
        Dim dataConnectionList As List(Of DataConnection) = DataConnection.GetPickListConnections()
        ASPxcboEmailDataConnection.DataSource = dataConnectionList
        ASPxcboEmailDataConnection.DataBind()

        If connectionID > 0 Then
            For Each itm As ListEditItem In ASPxcboEmailDataConnection.Items
                If CInt(itm.Value) = connectionID Then
                    itm.Selected = True
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the current user from Session("RSUser"). A super user gets every role; anyone else
    ''' gets only roles with a FolderSecurity row for FolderID. If a roleID above 0 is passed, the
    ''' first item whose value matches it is selected.
    ''' </summary>
    Private Sub PopulateEmailRoles(ByVal FolderID As Integer, Optional ByVal roleID As Integer = 0)
        Dim currentUser As FenreNix.User = DirectCast(Session("RSUser"), FenreNix.User)
        Dim SQL As String = ""
        If currentUser.IsSuperUser Then
            SQL = "SELECT Roles.RoleID, Roles.Role FROM Roles ORDER BY Roles.Role"
        Else
            SQL = String.Format("SELECT Roles.RoleID, Roles.Role FROM Roles INNER JOIN FolderSecurity ON Roles.RoleID = FolderSecurity.RoleID WHERE FolderSecurity.FolderID = {0} ORDER BY Roles.Role", FolderID)
        End If
        Dim dr As IDataReader = GeneralSQL.GetDataReader(SQL)
        ASPxcboEmailRoles.DataSource = dr
        ASPxcboEmailRoles.DataBind()
        ' The reader is closed only after DataBind has read its rows into the combo's items.
        dr.Close()
        If roleID > 0 Then
            For Each itm As ListEditItem In ASPxcboEmailRoles.Items
                If CInt(itm.Value) = roleID Then
                    itm.Selected = True
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the unsubscribe anchor when the box is checked; unchecking only hides the text box.
    ''' </summary>
    Private Sub chkUnsubscribe_CheckedChanged(sender As Object, e As EventArgs) Handles chkUnsubscribe.CheckedChanged
        If chkUnsubscribe.Checked Then
            txtUnsubscribe.Attributes.Add("style", "display: block;")
            Dim HRef As String = Request.Url.AbsoluteUri
            Dim Pos As Integer = HRef.IndexOf("EditSchedule", StringComparison.OrdinalIgnoreCase)
            Dim StartLink As String = HRef.Substring(0, Pos)
            ' The JobId query value is escaped, and a missing JobId becomes an empty value.
            ' "<EmailAddress>" stays in the link as literal text.
            Dim TheLink As String = StartLink & "Unsubscribe.aspx?JobID=" & Uri.EscapeDataString(If(Request.QueryString("JobId"), String.Empty)) & "&Email=<EmailAddress>"
            txtUnsubscribe.Text = "<a href='" & TheLink & "'>Unsubscribe</a>"
            ' This forces the second entry of ddlEmailOneAtATime and locks the list. Unchecking
            ' the box does not re-enable it or restore the earlier choice.
            ddlEmailOneAtATime.ClearSelection()
            ddlEmailOneAtATime.Items(1).Selected = True
            ddlEmailOneAtATime.Enabled = False
        Else
            txtUnsubscribe.Attributes.Add("style", "display: none;")
        End If
    End Sub

    Private Sub chkRunReport_CheckedChanged(sender As Object, e As EventArgs) Handles chkRunReport.CheckedChanged
        If chkRunReport.Checked Then
            txtRunReport.Attributes.Add("style", "display: block;")
            Dim DocID As Integer = 0
            ' Only the last checked node survives the loop. Its value loses its first character
            ' and the rest is parsed, so "R17" gives 17. With no node checked, DocID stays 0, and
            ' a non-numeric remainder makes CInt throw.
            For Each Node As RadTreeNode In RadTreeFolders.CheckedNodes
                DocID = CInt(Node.Value.Substring(1))
            Next
            Dim HRef As String = Request.Url.AbsoluteUri
            Dim Pos As Integer = HRef.IndexOf("EditSchedule", StringComparison.OrdinalIgnoreCase)
            Dim StartLink As String = HRef.Substring(0, Pos)
            Dim TheLink As String = StartLink & "CRViewer.aspx?DocID=" & DocID.ToString & "&User=administrator"
            txtRunReport.Text = "<a href='" & TheLink & "'>Run Report</a>"
        Else
            txtRunReport.Attributes.Add("style", "display: none;")
        End If
    End Sub

    ''' <summary>
    ''' Same link-building pattern as the unsubscribe handler, pointing back to this page with the
    ''' escaped JobId.
    ''' </summary>
    Private Sub chkEditSchedule_CheckedChanged(sender As Object, e As EventArgs) Handles chkEditSchedule.CheckedChanged
        If chkEditSchedule.Checked Then
            txtEditSchedule.Attributes.Add("style", "display: block;")
            Dim HRef As String = Request.Url.AbsoluteUri
            Dim Pos As Integer = HRef.IndexOf("EditSchedule", StringComparison.OrdinalIgnoreCase)
            Dim StartLink As String = HRef.Substring(0, Pos)
            Dim TheLink As String = StartLink & "EditSchedule.aspx?JobID=" & Uri.EscapeDataString(If(Request.QueryString("JobId"), String.Empty))
            txtEditSchedule.Text = "<a href='" & TheLink & "'>Edit Schedule</a>"
        Else
            txtEditSchedule.Attributes.Add("style", "display: none;")
        End If
    End Sub

    ''' <summary>
    ''' Runs the SQL in ASPxmemoEmailSQL against the chosen connection and lists the first column of
    ''' every returned row in ASPxcboEmailTest. Any exception is shown in ctlEmailTestMessage and
    ''' written to the log.
    ''' </summary>
    Private Sub ASPxbtnEmailTest_Click(sender As Object, e As EventArgs) Handles ASPxbtnEmailTest.Click
        Dim dsData As DataSet
        Dim testParameter As New FenreNix.DynamicParameter
        Try
            ' With no connection selected, only the message is set and execution continues with a
            ' parameter that has no ConnectionID.
            If ASPxcboEmailDataConnection.SelectedItem IsNot Nothing Then
                Dim dcItem As ListEditItem = ASPxcboEmailDataConnection.SelectedItem
                testParameter.ConnectionID = CInt(dcItem.Value)
                ctlEmailTestMessage.InnerHtml = "&nbsp;"
            Else
                ctlEmailTestMessage.InnerHtml = "You must select a Database Connection"
            End If
            ' When tracing is on, the connect string is logged only after passing through
            ' MaskConnectString.
            If Dorveno.RSCommon.IsTraceLogOn() Then
                Dim log As New EVSATOLog
                log.WriteComment("Starting External Parameter Test")
                log.WriteEntry("dynamicParameter.GetConnectString()", "ConnectString", MaskConnectString(testParameter.ConnectString))
                log.Close()
            End If
            Dim sql As String = ASPxmemoEmailSQL.Text
            ' The provider type picks the data access path. Any type other than "OLEDB" or "ODBC"
            ' runs no query and leaves the test list unchanged.
            If testParameter.ProviderType = "OLEDB" Then
                dsData = GeneralSQL.GetDataSetOleDb(testParameter.ConnectString, sql)
                ASPxcboEmailTest.Items.Clear()
                ' An empty first table clears the list and shows a message instead of adding
                ' items.
                If dsData.Tables(0).Rows.Count > 0 Then
                    For Each r As DataRow In dsData.Tables(0).Rows
                        Dim itm As New ListEditItem
                        itm.Text = r(0).ToString
                        itm.Value = r(0).ToString
                        ASPxcboEmailTest.Items.Add(itm)
                    Next
                Else
                    ctlEmailTestMessage.InnerHtml = "There was no data found.  More information can be found in the trace log files"
                End If
            ElseIf testParameter.ProviderType = "ODBC" Then
                dsData = GeneralSQL.GetDataSetODBC(testParameter.ConnectString, sql)
                ASPxcboEmailTest.Items.Clear()
                If dsData.Tables(0).Rows.Count > 0 Then
                    For Each r As DataRow In dsData.Tables(0).Rows
                        Dim itm As New ListEditItem
                        itm.Text = r(0).ToString
                        itm.Value = r(0).ToString
                        ASPxcboEmailTest.Items.Add(itm)
                    Next
                Else
                    ctlEmailTestMessage.InnerHtml = "There was no data found.  More information can be found in the trace log files"
                End If
            End If
        Catch ex As Exception
            ' The log entry records the SQL text with the exception message and stack trace, so a
            ' failing query can be reproduced.
            ctlEmailTestMessage.InnerHtml = ex.Message
            Dim log As New EVSATOLog
            log.WriteEntry("ASPxbtnEmailTest_Click()", "SQL", ASPxmemoEmailSQL.Text)
            log.WriteEntry("ASPxbtnEmailTest_Click()", "Exception", ex.Message)
            log.WriteEntry("ASPxbtnEmailTest_Click()", "StackTrace", ex.StackTrace)
            log.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Null or empty input is returned as it is. Otherwise every password or pwd value, up to the
    ''' next semicolon, is replaced while the key keeps its original case and surrounding spaces are
    ''' dropped. For example, "Server=a;Pwd = xyz;" gives "Server=a;Pwd=*****;".
    ''' </summary>
    Private Shared Function MaskConnectString(ByVal connectString As String) As String
        If String.IsNullOrEmpty(connectString) Then Return connectString
        Return Regex.Replace(connectString, "(password|pwd)\s*=\s*[^;]*", "$1=*****", RegexOptions.IgnoreCase)
    End Function
#End Region
End Class
