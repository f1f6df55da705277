' Maintains the FolderSecurity link table, which grants roles access to folders, and reads the
' grants that apply to a user. Every member is shared. Each one builds literal SQL from integer
' IDs and sends it through SQLHelper.
Option Strict On
Option Explicit On 

Imports System.Text
Imports System.Data.OleDb

Public Class FolderSecurity

  '---------------------------------------------------
  ' Name:         InsertIntoDB
  ' Inputs:       Role ID, Folder ID.
  ' Returns:      Nothing.
  ' Assumptions:  None.
  '---------------------------------------------------
  Public Shared Sub InsertIntoDB(ByVal RoleID As Integer, ByVal FolderID As Integer)
    Dim sbSQL As StringBuilder
    sbSQL = New StringBuilder()

    ' Adds one role-folder pair. For example, RoleID 2 and FolderID 9 produce INSERT INTO
    ' FolderSecurity(RoleID, FolderID) VALUES(2, 9).
    sbSQL.Append("INSERT INTO FolderSecurity(RoleID, FolderID) ")
    sbSQL.Append("VALUES(")
    sbSQL.Append(RoleID)
    sbSQL.Append(", ")
    sbSQL.Append(FolderID)
    sbSQL.Append(")")
    SQLHelper.ExecuteSQLCommand(sbSQL.ToString)

  End Sub

  '---------------------------------------------------
  ' Name:         DeleteFromDB
  ' Inputs:       Role ID, Folder ID.
  ' Returns:      Nothing.
  ' Assumptions:  None.
  '---------------------------------------------------
  Public Shared Sub DeleteFromDB(ByVal RoleID As Integer, ByVal FolderID As Integer)
    Dim strSQL As String

    ' Removes only the one grant of that role to that folder.
    strSQL = "DELETE FROM FolderSecurity WHERE RoleID = " & RoleID & " AND FolderID = " & FolderID
    SQLHelper.ExecuteSQLCommand(strSQL)
  End Sub

  '---------------------------------------------------
  ' Name:         DeleteFromDB
  ' Inputs:       Role ID.
  ' Returns:      Nothing.
  ' Assumptions:  None.
  '---------------------------------------------------
  Public Shared Sub DeleteFromDB(ByVal RoleID As Integer)
    Dim strSQL As String

    ' Removes every folder grant held by the role, whatever the folder.
    strSQL = "DELETE FROM FolderSecurity WHERE RoleID = " & RoleID
    SQLHelper.ExecuteSQLCommand(strSQL)
  End Sub

  ''' <summary>
  ''' Joins through UserRoles, so the user gets one row per role-folder grant. A folder granted to
  ''' two of the user's roles appears twice. ParentID is taken from Folders for each granted folder.
  ''' </summary>
  Public Shared Function GetFolderSecurityDS(ByVal UserID As Integer) As DataSet
    Dim strSQL As String = "SELECT FolderSecurity.RoleID, FolderSecurity.FolderID, Folders.ParentID " & _
                           "FROM " & _
                           "Folders INNER JOIN (FolderSecurity INNER JOIN UserRoles ON FolderSecurity.RoleID = UserRoles.RoleID) ON Folders.FolderID = FolderSecurity.FolderID " & _
                           "WHERE UserRoles.UserID = " & UserID.ToString

    Return SQLHelper.GetDataset(strSQL)
  End Function

End Class
