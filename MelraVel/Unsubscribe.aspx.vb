''' <summary>
''' Removes an email address from a scheduled job's mailing when the page is opened with jobID and
''' email query values. Page_Load passes them to DeleteEmail, which reads the job row and writes
''' back its semicolon-separated SendMailTo list without that address. When the job mails a role,
''' matching role members get an UnsubscribedFromJob user option. If the address was found in either
''' place, it is appended with a timestamp to the job's UnsubscribedEmail option; a missing query
''' value or a non-integer jobID does nothing.
''' </summary>
Public Class Unsubscribe
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim strJobID As String = Request.QueryString("jobID")
        Dim strEmail As String = Request.QueryString("email")

        ' Both query values must be present, though empty strings still pass this test.
        If strJobID IsNot Nothing AndAlso strEmail IsNot Nothing Then
            DeleteEmail(strJobID, strEmail)

        End If

    End Sub

    Private Sub DeleteEmail(ByVal jobID As String, ByVal emailAddress As String)
        Dim validJobID As Integer
        ' A non-numeric jobID ends the method silently; only the parsed integer is put into the
        ' query text.
        If Not Integer.TryParse(jobID, validJobID) Then
            Exit Sub
        End If

        Dim reader As IDataReader = FenreNix.GeneralSQL.GetDataReader("SELECT RoleID, SendMailTo, UseRoleForEmail FROM ScheduleJobs WHERE JobID = " & validJobID.ToString)
        Dim emailList As String = ""
        Dim isUsingRole As Boolean = False
        Dim roleID As Integer = 0
        Dim removedUser As Boolean = False

        ' If several rows came back, the last one's values win; no rows leaves the defaults, so
        ' the list is empty and the role branch is skipped.
        While reader.Read
            roleID = CInt(reader.Item("RoleID"))
            emailList = reader.Item("SendMailTo").ToString
            isUsingRole = CBool(reader.Item("UseRoleForEmail"))
        End While
        reader.Close()

        ' A list of one character or less is left unchanged in the database.
        If emailList.Trim.Length > 1 Then

            Dim arrEmailArray As String() = Nothing
            Dim newEMailList = ""
            arrEmailArray = emailList.Split(Convert.ToChar(";"))

            If Not arrEmailArray Is Nothing Then
                For Each itmEmail As String In arrEmailArray

                    If itmEmail.Trim() = emailAddress.Trim() Then
                        removedUser = True
                    Else
                        newEMailList += itmEmail.Trim & ";"

                    End If

                Next
            End If

            If newEMailList.EndsWith(";"c) Then

                newEMailList = newEMailList.Remove(newEMailList.Length - 1, 1)

            End If

            ' The update runs even when no entry matched, storing the list in trimmed form; single
            ' quotes are doubled.
            FenreNix.GeneralSQL.ExecuteNonQuery("UPDATE ScheduleJobs SET SendMailTo = '" & newEMailList.Replace("'", "''") & "' WHERE JobID = " & validJobID.ToString)

        End If

            ' The role check runs whether or not the list was updated, using the role read from
            ' the job row.
            If isUsingRole Then
                Dim users As List(Of FenreNix.User)
                users = FenreNix.User.GetUsersInRole(roleID)
                For Each singleUser As FenreNix.User In users
                    If singleUser.Email.Trim.Length > 0 Then
                        If singleUser.Email.Trim = emailAddress.Trim Then
                            ' The stored value is the job ID and the current time joined by a
                            ' comma.
                            FenreNix.UserOption.InsertUserOption(singleUser.ID, "UnsubscribedFromJob", jobID & "," & Now)
                            removedUser = True
                        End If
                    End If
                Next
            End If

            If removedUser Then
                ' Entries are "email,time" and are joined by ";", so each unsubscribe extends the
                ' existing value instead of replacing it.
                Dim dbOptions As String = FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(CInt(jobID), "UnsubscribedEmail")
                If dbOptions.Trim.Length = 0 Then
                    dbOptions = emailAddress & "," & Now
                Else
                    dbOptions &= ";" & emailAddress & "," & Now
                End If
                FenreNix.ScheduleOption.InsertScheduleOption(CInt(jobID), "UnsubscribedEmail", dbOptions)
            End If

    End Sub

End Class
