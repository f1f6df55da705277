' Writes single columns of one Users row in an Access database through OleDb. Each method opens
' its own connection from the inherited ConnectionString, binds two parameters and returns the
' number of rows changed, as reported by the inherited ExecuteNonQuery. The Using block closes the
' connection after the call, including when it throws.
Imports System
Imports System.Data
Imports System.Security.Cryptography
Imports System.Data.OleDb

Namespace AccessClient
    Partial Public Class AccessProvider
        Inherits RSProvider

        Public Overrides Function UpdateUserLogonCount(ByVal userID As Integer, ByVal count As Integer) As Integer

            Dim result As Integer
            Dim SQL As String = "UPDATE [Users] SET LogonCount = @Count WHERE UserID = @UserID"

            Using Cn As New OleDbConnection(Me.ConnectionString)
                Dim Cmd As New OleDbCommand(SQL, Cn)
                Cmd.CommandType = CommandType.Text

                ' Writes one more than the count passed in, so passing 4 stores 5. OleDb binds
                ' parameters by position, not by name, so this Add must stay ahead of @UserID to
                ' match the order in the SQL.
                Cmd.Parameters.Add("@Count", OleDbType.Integer).Value = count + 1
                Cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

                Cn.Open()

                result = ExecuteNonQuery(Cmd)

            End Using

            Return result

        End Function

        Public Overrides Function UpdatePassword(ByVal password As String, ByVal userID As Integer) As Integer

            Dim result As Integer
            Dim SQL As String = "UPDATE Users SET [Password] = @Password WHERE UserID = @UserID"

            Using Cn As New OleDbConnection(Me.ConnectionString)

                Dim Cmd As New OleDbCommand(SQL, Cn)
                Cmd.CommandType = CommandType.Text

                ' The same positional rule applies here: @Password must be added first and @UserID
                ' second.
                Cmd.Parameters.Add("@Password", OleDbType.VarChar, 50).Value = password
                Cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

                Cn.Open()

                result = ExecuteNonQuery(Cmd)

            End Using

            Return result

        End Function

    End Class
End Namespace
