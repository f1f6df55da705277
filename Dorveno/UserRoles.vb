' Maintains the UserRoles link table that assigns users to roles, through shared methods that
' build SQL text from integer IDs and run it through SQLHelper.
Imports System.Text
Imports VB = Microsoft.VisualBasic


Public Class UserRoles

    Public Enum FieldType
        RoleID
        UserID
    End Enum
    ''' <summary>
    ''' Stamps the row with ModifiedBy and the current time; it does not check for an existing pair,
    ''' which ExistsInDB can answer first.
    ''' </summary>
    Public Shared Sub InsertIntoDB(ByVal RoleID As Int32, ByVal UserID As Int32, ByVal ModifiedBy As String)

        Dim sql As New StringBuilder

        sql.Append("INSERT INTO UserRoles(RoleID, UserID, ModifiedBy, ModifiedDate) ")
        sql.Append("VALUES(")
        sql.Append(RoleID)
        sql.Append(", ")
        sql.Append(UserID)
        sql.Append(", ")
        sql.Append(DBColumnData.FormatStringForSQL(ModifiedBy))
        sql.Append(", ")
        sql.Append(DBColumnData.FormatDate(Now))
        sql.Append(")")
        SQLHelper.ExecuteSQLCommand(sql.ToString)

    End Sub
    ''' <summary>
    ''' True when at least one UserRoles row links the pair; the reader is closed in Finally even
    ''' though both branches return.
    ''' </summary>
    Public Shared Function ExistsInDB(ByVal RoleID As Int32, ByVal UserID As Int32) As Boolean
        Dim sql As String
        Dim dr As OleDb.OleDbDataReader
        sql = "SELECT UserRoleID FROM UserRoles WHERE RoleID = " & RoleID & " AND UserID = " & UserID
        dr = SQLHelper.GetDataReader(sql)
        Try
            If dr.HasRows Then
                Return True
            Else
                Return False
            End If
        Finally
            dr.Close()
        End Try

    End Function

    ''' <summary>
    ''' Removes every user from the role.
    ''' </summary>
    Public Shared Sub DeleteFromDB(ByVal RoleID As Int32)

        Dim sql As String
        sql = "DELETE FROM UserRoles WHERE RoleID = " & RoleID
        SQLHelper.ExecuteSQLCommand(sql)

    End Sub
    Public Shared Sub DeleteFromDB(ByVal RoleID As Int32, ByVal UserID As Int32)
        Dim sql As String
        sql = "DELETE FROM UserRoles WHERE RoleID = " & RoleID & " AND UserID = " & UserID
        SQLHelper.ExecuteSQLCommand(sql)
    End Sub
    ''' <summary>
    ''' Field picks which column ID matches: FieldType.RoleID behaves like the single-argument
    ''' overload, while FieldType.UserID removes the user from all roles.
    ''' </summary>
    Public Shared Sub DeleteFromDB(ByVal ID As Integer, ByVal Field As FieldType)
        Dim sql As String = ""
        If Field = FieldType.RoleID Then
            sql = "DELETE FROM UserRoles WHERE RoleID = " & ID
        ElseIf Field = FieldType.UserID Then
            sql = "DELETE FROM UserRoles WHERE UserID = " & ID
        End If
        SQLHelper.ExecuteSQLCommand(sql)
    End Sub

End Class
