Imports System.Data
Imports System.Data.OleDb

Namespace AccessClient
    Partial Public Class AccessProvider
        Inherits RSProvider

#Region "TrustedSystems"

        ''' <summary>
        ''' Deletes a row from the TrustedSystems table. Returns true if row deleted.
        ''' </summary>
        ''' <param name="systemName">System Name. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DeleteTrustedSystemBySystemName(ByVal systemName As String) As Boolean

            ' This statement touches only TrustedSystems. Rows in TrustedUsers for the same system
            ' stay unless DeleteTrustedUserBySystemName is also called.
            Const SQL As String = "DELETE FROM TrustedSystems WHERE SystemName = @SystemName"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                ' OLE DB binds parameters by position, not by name, so the order of the Add calls
                ' must match the order of the placeholders in the SQL. The same rule holds for
                ' every command in this class. The size of 100 limits the value sent, so a longer
                ' name is cut to that length before it is compared.
                command.Parameters.Add("@SystemName", OleDbType.VarChar, 100).Value = systemName
                connection.Open()
                ' The result is True only when exactly one row is affected. An unknown name gives
                ' False.
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function

        ''' <summary>
        ''' Returns true if row exists in TrustedSystems table.
        ''' </summary>
        ''' <param name="systemName">System Name. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DoesTrustedSystemExist(ByVal systemName As String) As Boolean

            Const SQL As String = _
                "SELECT SystemName FROM TrustedSystems WHERE SystemName = @SystemName"
            ' Set inside the Using block and returned after it, so the connection is already
            ' closed when the result leaves the method.
            Dim returnValue As Boolean = False

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@SystemName", OleDbType.VarChar, 100).Value = systemName
                connection.Open()
                Dim reader As IDataReader = _
                    Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    returnValue = True
                End If
            End Using

            Return returnValue


        End Function

#End Region

#Region "TrustedUsers"

        ''' <summary>
        ''' Returns list of TrustedUserDetails filtered by systemName.
        ''' </summary>
        ''' <param name="systemName">System Name.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetTrustedUsersBySystemName(ByVal systemName As String) As List(Of TrustedUserDetails)

            Const SQL As String = "SELECT * FROM TrustedUsers WHERE SystemName = @SystemName"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@SystemName", OleDbType.VarChar, 100).Value = systemName
                connection.Open()
                ' The Return expression is evaluated before End Using disposes the connection, so
                ' the reader is still open while the collection is built from it.
                Return Me.GetTrustedUserCollectionFromReader(Me.ExecuteReader(command))
            End Using

        End Function

        ''' <summary>
        ''' Returns a TrustedUserDetails object based on Primary Key.
        ''' </summary>
        ''' <param name="systemName">System Name. Not nullable.</param>
        ''' <param name="trustedSystemUserID">Trusted System User ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetTrustedUserBySystemNameTrustedSystemUserID(ByVal systemName As String, _
        ByVal trustedSystemUserID As String) As TrustedUserDetails

            Const SQL As String = _
                "SELECT * FROM TrustedUsers WHERE SystemName = @SystemName AND TrustedSystemUserID = @TrustedSystemUserID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@SystemName", OleDbType.VarChar, 100).Value = systemName
                ' Bound in the order SystemName, then TrustedSystemUserID, to match the WHERE
                ' clause. Both values must match.
                command.Parameters.Add("@TrustedSystemUserID", OleDbType.VarChar, 50).Value = trustedSystemUserID
                connection.Open()
                Dim reader As IDataReader = _
                    Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    ' Only the first matching row is mapped. Any further rows with the same pair
                    ' are ignored.
                    Return Me.GetTrustedUserFromReader(reader)
                Else
                    ' No match returns Nothing, so callers must check the result before using it.
                    Return Nothing
                End If
            End Using

        End Function

        ''' <summary>
        ''' Updates a row in the TrustedUsers table. Returns true if row updated.
        ''' </summary>
        ''' <param name="trustedUser">Trusted User</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function UpdateTrustedUser(ByVal trustedUser As TrustedUserDetails) As Boolean

            ' SystemName is not in the SET list. The row keeps its system and is found by ID
            ' alone.
            Const SQL As String = _
                "UPDATE TrustedUsers SET UserID = @UserID, TrustedSystemUserID = @TrustedSystemUserID" & _
                " WHERE ID = @ID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                ' Added in the order UserID, TrustedSystemUserID, ID to match the SET and WHERE
                ' placeholders. Reordering these would write values into the wrong columns.
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = trustedUser.UserID
                command.Parameters.Add("@TrustedSystemUserID", OleDbType.VarChar, 50).Value = trustedUser.TrustedSystemUserID
                command.Parameters.Add("@ID", OleDbType.Integer).Value = trustedUser.ID
                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function

        ''' <summary>
        ''' Inserts a row in the TrustedUsers table. Returns rows affected count.
        ''' </summary>
        ''' <param name="trustedUser">Trusted User</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function InsertTrustedUser(ByVal trustedUser As TrustedUserDetails) As Integer

            ' No ID is supplied, so the table generates it.
            Const SQL As String = _
                "INSERT INTO TrustedUsers(SystemName, TrustedSystemUserID, UserID)" & _
                " VALUES (@SystemName, @TrustedSystemUserID, @UserID)"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@SystemName", OleDbType.VarChar, 100).Value = trustedUser.SystemName
                command.Parameters.Add("@TrustedSystemUserID", OleDbType.VarChar, 50).Value = trustedUser.TrustedSystemUserID
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = trustedUser.UserID
                connection.Open()
                ' Returns the affected-row count, not the generated ID. The security and option
                ' inserts differ here because they read @@IDENTITY.
                Return Me.ExecuteNonQuery(command)
            End Using

        End Function

        ''' <summary>
        ''' Deletes a row from the TrustedUsers table by primary key. Returns true if row deleted.
        ''' </summary>
        ''' <param name="ID">ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DeleteTrustedUserByID(ByVal ID As Integer) As Boolean

            Const SQL As String = "DELETE FROM TrustedUsers WHERE ID = @ID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@ID", OleDbType.Integer).Value = ID
                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function

        ''' <summary>
        ''' Deletes a row from the TrustedUsers table by a foreign key. Returns true if row deleted.
        ''' </summary>
        ''' <param name="userID">User ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DeleteTrustedUserByUserID(ByVal userID As Integer) As Boolean

            ' Every TrustedUsers row for this user is removed. The result is True only when
            ' exactly one row was deleted, so deleting two rows returns False.
            Const SQL As String = "DELETE FROM TrustedUsers WHERE UserID = @UserID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function

        ''' <summary>
        ''' Deletes a row from the TrustedUsers table by a foreign key. Returns true if row deleted.
        ''' </summary>
        ''' <param name="systemName">System Name. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DeleteTrustedUserBySystemName(ByVal systemName As String) As Boolean

            ' Every user of the system is removed. The result is True only when exactly one row
            ' was deleted.
            Const SQL As String = "DELETE FROM TrustedUsers WHERE SystemName = @SystemName"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@SystemName", OleDbType.VarChar, 100).Value = systemName
                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function

        ''' <summary>
        ''' Returns true if row exists in TrustedUsers table.
        ''' </summary>
        ''' <param name="systemName">System Name. Not nullable.</param>
        ''' <param name="trustedSystemUserID">Trusted System User ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DoesTrustedUserExist(ByVal systemName As String, _
        ByVal trustedSystemUserID As String) As Boolean

            Const SQL As String = _
                "SELECT ID FROM TrustedUsers WHERE SystemName = @SystemName AND TrustedSystemUserID = @TrustedSystemUserID"
            Dim returnValue As Boolean = False

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@SystemName", OleDbType.VarChar, 100).Value = systemName
                command.Parameters.Add("@TrustedSystemUserID", OleDbType.VarChar, 50).Value = trustedSystemUserID
                connection.Open()
                Dim reader As IDataReader = _
                Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    returnValue = True
                End If
            End Using

            Return returnValue


        End Function

        ''' <summary>
        ''' Returns true if row exists in TrustedUsers table.
        ''' </summary>
        ''' <param name="systemName">System Name. Not nullable.</param>
        ''' <param name="trustedSystemUserID">Trusted System User ID. Not nullable.</param>
        ''' <param name="userID">User ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DoesTrustedUserExist(ByVal systemName As String, _
        ByVal trustedSystemUserID As String, _
        ByVal userID As Integer) As Boolean

            ' This is narrower than the two-argument overload, because the pair must also be
            ' linked to this userID. The same external ID mapped to another user gives False.
            Const SQL As String = _
                "SELECT ID FROM TrustedUsers " & _
                "WHERE SystemName = @SystemName AND TrustedSystemUserID = @TrustedSystemUserID AND UserID = @UserID"
            Dim returnValue As Boolean = False

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@SystemName", OleDbType.VarChar, 100).Value = systemName
                command.Parameters.Add("@TrustedSystemUserID", OleDbType.VarChar, 50).Value = trustedSystemUserID
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                connection.Open()
                Dim reader As IDataReader = _
                    Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    returnValue = True
                End If
            End Using

            Return returnValue

        End Function

#End Region

#Region "UserDocumentSecurity"

        ''' <summary>
        ''' Returns list of UserDocumentSecurityDetails based on Foreign Key.
        ''' </summary>
        ''' <param name="userID">User ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetUserDocumentSecurityByUserID(ByVal userID As Integer) As List(Of UserDocumentSecurityDetails)

            Const SQL As String = "SELECT * FROM UserDocumentSecurity WHERE UserID = @UserID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                connection.Open()
                Return Me.GetUserDocumentSecurityCollectionFromReader(Me.ExecuteReader(command))
            End Using

        End Function

        ''' <summary>
        ''' Returns the FolderID and ParentID of the folder holding each report the user has been
        ''' granted. There is one row per granted report, so a folder holding three granted reports
        ''' appears three times.
        ''' </summary>
        Public Overrides Function GetUserDocumentSecurityDS(ByVal userID As Integer) As DataSet

            ' Access SQL requires each extra INNER JOIN to be nested in parentheses, and the
            ' statement will not parse without them. A grant whose report, or whose report's
            ' folder, has no matching row drops out of the result.
            Const SQL As String = "SELECT Folders.FolderID, Folders.ParentID " & _
                                    "FROM Folders INNER JOIN (UserDocumentSecurity INNER JOIN Reports ON UserDocumentSecurity.ReportID = Reports.ReportID) " & _
                                    "ON Folders.FolderID = Reports.FolderID WHERE UserDocumentSecurity.UserID = @UserID"

            Dim _ds As New DataSet()

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                connection.Open()
                Dim da As New OleDbDataAdapter(command)
                ' The connection is already open, so Fill leaves it open and the Using block
                ' closes it. The rows land in a table named "Table".
                da.Fill(_ds)
                Return _ds
            End Using
        End Function

        ''' <summary>
        ''' Returns true if row exists in UserDocumentSecurity table.
        ''' </summary>
        ''' <param name="userID">User ID. Not nullable.</param>
        ''' <param name="reportID">Report ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function IsUserAuthorizedToDocument(ByVal userID As Integer, ByVal reportID As Integer) As Boolean

            ' DISTINCT and SingleRow make duplicate grants harmless, because any single row means
            ' the user is authorized.
            Const SQL As String = _
                "SELECT DISTINCT UserID FROM UserDocumentSecurity WHERE UserID = @UserID AND ReportID = @ReportID"
            Dim returnValue As Boolean = False

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                command.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportID
                connection.Open()
                Dim reader As IDataReader = _
                    Me.ExecuteReader(command, CommandBehavior.SingleRow)
                ' Only a direct grant on this report counts. A grant on the report's folder is not
                ' consulted here.
                If reader.Read() Then
                    returnValue = True
                End If
            End Using

            Return returnValue

        End Function

        ''' <summary>
        ''' Inserts a row in the UserDocumentSecurity table. Returns autogen'd key.
        ''' </summary>
        ''' <param name="userDocumentSecurity">User Document Security</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function InsertUserDocumentSecurity(ByVal userDocumentSecurity As UserDocumentSecurityDetails) As Integer

            Const SQL As String = _
                "INSERT INTO UserDocumentSecurity(UserID, ReportID, ModifiedBy, ModifiedDate)" & _
                " VALUES (@UserID, @ReportID, @ModifiedBy, @ModifiedDate)"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userDocumentSecurity.UserID
                command.Parameters.Add("@ReportID", OleDbType.Integer).Value = userDocumentSecurity.ReportID
                ' No size is given, so the parameter takes its size from the value.
                command.Parameters.Add("@ModifiedBy", OleDbType.VarChar).Value = userDocumentSecurity.ModifiedBy
                command.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = userDocumentSecurity.ModifiedDate
                connection.Open()
                Me.ExecuteNonQuery(command)
                ' @@IDENTITY is scoped to the connection, so it must run on this same open
                ' connection right after the insert. On a fresh connection it would not return
                ' this row's key.
                Return CInt(New OleDbCommand("SELECT @@IDENTITY", connection).ExecuteScalar())
            End Using

        End Function

        ''' <summary>
        ''' Deletes a row from the UserDocumentSecurity table by a composite primary key. Returns true if row deleted.
        ''' </summary>
        ''' <param name="userID">User ID. Not nullable.</param>
        ''' <param name="reportID">Report ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DeleteUserDocumentSecurityByUserIDAndReportID(ByVal userID As Integer, ByVal reportID As Integer) As Boolean

            ' Both keys must match. The result is True only when exactly one grant was removed.
            Const SQL As String = "DELETE FROM UserDocumentSecurity WHERE UserID = @UserID AND ReportID = @ReportID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                command.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportID
                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function

        ''' <summary>
        ''' Deletes a row from the UserDocumentSecurity table by a foreign key. Returns true if row deleted.
        ''' </summary>
        ''' <param name="userID">User ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DeleteUserDocumentSecurityByUserID(ByVal userID As Integer) As Boolean

            ' All grants of this user are removed. Three deleted rows still return False, because
            ' only a count of exactly one gives True.
            Const SQL As String = "DELETE FROM UserDocumentSecurity WHERE UserID = @UserID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function

        ''' <summary>
        ''' Deletes a row from the UserDocumentSecurity table by a foreign key. Returns true if row deleted.
        ''' </summary>
        ''' <param name="reportID">Report ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DeleteUserDocumentSecurityByReportID(ByVal reportID As Integer) As Boolean

            ' All grants on this report are removed, for every user. The result is True only when
            ' exactly one row went.
            Const SQL As String = "DELETE FROM UserDocumentSecurity WHERE ReportID = @ReportID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportID
                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function

#End Region

#Region "UserFolderSecurity"

        ''' <summary>
        ''' Returns list of UserFolderSecurityDetails based on Foreign Key.
        ''' </summary>
        ''' <param name="userID">User ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetUserFolderSecurityByUserID(ByVal userID As Integer) As List(Of UserFolderSecurityDetails)

            Const SQL As String = "SELECT * FROM UserFolderSecurity WHERE UserID = @UserID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                connection.Open()
                Return Me.GetUserFolderSecurityCollectionFromReader(Me.ExecuteReader(command))
            End Using

        End Function

        Public Overrides Function GetUserFolderSecurityDS(ByVal userID As Integer) As DataSet

            ' The INNER JOIN drops grants whose FolderID has no row in Folders. Each remaining
            ' grant yields one row.
            Const SQL As String = "SELECT UserFolderSecurity.FolderID, Folders.ParentID " & _
            "FROM UserFolderSecurity INNER JOIN Folders ON UserFolderSecurity.FolderID = Folders.FolderID" & _
            " WHERE UserFolderSecurity.UserID = @UserID"

            Dim _ds As New DataSet()
            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                connection.Open()
                Dim da As New OleDbDataAdapter(command)
                ' As in the document version, Fill leaves the already open connection open, and
                ' the rows land in a table named "Table".
                da.Fill(_ds)
                Return _ds
            End Using
        End Function

        ''' <summary>
        ''' Returns true if row exists in UserFolderSecurity table.
        ''' </summary>
        ''' <param name="userID">User ID. Not nullable.</param>
        ''' <param name="folderID">Folder ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function IsUserAuthorizedToFolder(ByVal userID As Integer, ByVal folderID As Integer) As Boolean

            ' Only a direct grant on this folder counts. Grants on its parent folders are not
            ' consulted here.
            Const SQL As String = _
                "SELECT DISTINCT UserID FROM UserFolderSecurity WHERE UserID = @UserID AND FolderID = @FolderID"
            Dim returnValue As Boolean = False

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                command.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID
                connection.Open()
                Dim reader As IDataReader = _
                Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    returnValue = True
                End If
            End Using

            Return returnValue

        End Function

        ''' <summary>
        ''' Inserts a row in the UserFolderSecurity table. Returns autogen'd key.
        ''' </summary>
        ''' <param name="userFolderSecurity">User Folder Security</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function InsertUserFolderSecurity(ByVal userFolderSecurity As UserFolderSecurityDetails) As Integer

            Const SQL As String = _
                "INSERT INTO UserFolderSecurity(UserID, FolderID, ModifiedBy, ModifiedDate)" & _
                " VALUES (@UserID, @FolderID, @ModifiedBy, @ModifiedDate)"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userFolderSecurity.UserID
                command.Parameters.Add("@FolderID", OleDbType.Integer).Value = userFolderSecurity.FolderID
                command.Parameters.Add("@ModifiedBy", OleDbType.VarChar).Value = userFolderSecurity.ModifiedBy
                command.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = userFolderSecurity.ModifiedDate
                connection.Open()
                Me.ExecuteNonQuery(command)
                ' The same @@IDENTITY rule applies as in the document insert: it must run on this
                ' connection, right after the insert.
                Return CInt(New OleDbCommand("SELECT @@IDENTITY", connection).ExecuteScalar())
            End Using

        End Function

        ''' <summary>
        ''' Deletes a row from the UserFolderSecurity table by a composite primary key. Returns true if row deleted.
        ''' </summary>
        ''' <param name="userID">User ID. Not nullable.</param>
        ''' <param name="folderID">Folder ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DeleteUserFolderSecurityByUserIDAndFolderID(ByVal userID As Integer, ByVal folderID As Integer) As Boolean

            Const SQL As String = "DELETE FROM UserFolderSecurity WHERE UserID = @UserID AND FolderID = @FolderID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                command.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID
                connection.Open()
                ' The result is True only when exactly one row matched both keys.
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function

        ''' <summary>
        ''' Deletes a row from the UserFolderSecurity table by a foreign key. Returns true if row deleted.
        ''' </summary>
        ''' <param name="userID">User ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DeleteUserFolderSecurityByUserID(ByVal userID As Integer) As Boolean

            Const SQL As String = "DELETE FROM UserFolderSecurity WHERE UserID = @UserID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                connection.Open()
                ' All folder grants of this user are removed. The result is True only when exactly
                ' one row was deleted.
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function

        ''' <summary>
        ''' Deletes a row from the UserFolderSecurity table by a foreign key. Returns true if row deleted.
        ''' </summary>
        ''' <param name="folderID">Folder ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DeleteUserFolderSecurityByFolderID(ByVal folderID As Integer) As Boolean

            Const SQL As String = "DELETE FROM UserFolderSecurity WHERE FolderID = @FolderID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID
                connection.Open()
                ' Grants on this folder are removed for every user. The result is True only when
                ' exactly one row went.
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function

#End Region

#Region "UserOptions"

        ''' <summary>
        ''' Returns list of UserOptionDetails filtered by userID.
        ''' </summary>
        ''' <param name="userID">User ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetUserOptionsByUserID(ByVal userID As Integer) As List(Of UserOptionDetails)

            ' Rows come back ordered by the Folder column, not by insertion order.
            Const SQL As String = "SELECT * FROM UserOptions WHERE UserID = @UserID ORDER BY Folder"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                connection.Open()
                Return Me.GetUserOptionCollectionFromReader(Me.ExecuteReader(command))
            End Using

        End Function

        ''' <summary>
        ''' Returns a UserOptionDetails object based on the primary key.
        ''' </summary>
        ''' <param name="userOptionsID">User Options ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetUserOptionByID(ByVal userOptionsID As Integer) As UserOptionDetails

            Const SQL As String = "SELECT * FROM UserOptions WHERE UserOptionsID = @UserOptionsID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserOptionsID", OleDbType.Integer).Value = userOptionsID
                connection.Open()
                Dim reader As IDataReader = _
                    Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    ' Only the first row is mapped. No match returns Nothing.
                    Return Me.GetUserOptionFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using

        End Function

        ''' <summary>
        ''' Returns the OptionValue for a given UserID and OptionDescription.
        ''' Returns string.Empty if nothing found.
        ''' </summary>
        ''' <param name="userID">User ID. Not nullable.</param>
        ''' <param name="optionDescription">Option Description. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetUserOptionValueByUserIDAndDescription(ByVal userID As Integer, ByVal optionDescription As String) As String

            ' If several rows share the same user and description, only the value from the first
            ' row returned is used.
            Const SQL As String = _
                "SELECT OptionValue FROM UserOptions WHERE UserID = @UserID AND OptionDescription = @OptionDescription"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                command.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = optionDescription
                connection.Open()
                Dim reader As IDataReader = _
                    Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    ' A NULL OptionValue becomes String.Empty through DBNull.ToString. It then
                    ' cannot be told apart from a missing row.
                    Return reader("OptionValue").ToString()
                Else
                    Return String.Empty
                End If
            End Using

        End Function

        ''' <summary>
        ''' Inserts a row in the UserOptions table. Returns autogen'd key unless row already exists, in which case number of rows affected is returned.
        ''' </summary>
        ''' <param name="userOption">User Option.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function InsertUserOption(ByVal userOption As UserOptionDetails) As Integer

            ' The user and description pair is looked up as the option's natural key. Whether a
            ' row exists decides between insert and update.
            Const SQLSelect As String = _
                "SELECT * FROM UserOptions WHERE UserID = @UserID AND OptionDescription = @OptionDescription"

            ' count only ever ends as 0 or 1, because the reader is read at most once.
            Dim count As Integer = 0
            Dim userOptionsID As Integer = 0

            'First check existence of combo user/description
            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQLSelect, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userOption.UserID
                command.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = userOption.OptionDescription
                connection.Open()
                Dim reader As IDataReader = _
                    Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    count = count + 1
                    ' The key of the existing row is kept so the update below can target it
                    ' directly.
                    userOptionsID = CInt(reader("UserOptionsID"))
                End If
            End Using

            ' No matching row means a new option. Otherwise the existing row's value is
            ' overwritten.
            If count = 0 Then
                ' It's new, so insert a row
                Const SQLInsert As String = _
                    "INSERT INTO UserOptions(UserID, OptionDescription, OptionValue)" & _
                    " VALUES (@UserID, @OptionDescription, @OptionValue)"

                Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                    Dim command As OleDbCommand = New OleDbCommand(SQLInsert, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@UserID", OleDbType.Integer).Value = userOption.UserID
                    command.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = userOption.OptionDescription
                    ' Option values are sent with a limit of 255 characters, the same as the
                    ' description.
                    command.Parameters.Add("@OptionValue", OleDbType.VarChar, 255).Value = userOption.OptionValue
                    connection.Open()
                    Me.ExecuteNonQuery(command)
                    ' The insert path returns the new UserOptionsID, read from the same connection
                    ' that ran the insert.
                    Return CInt(New OleDbCommand("SELECT @@IDENTITY", connection).ExecuteScalar())
                End Using
            Else
                ' The WHERE clause pairs the key just read with the description, so only the row
                ' found above is touched.
                Const SQLUpdate As String = _
                    "UPDATE UserOptions SET OptionValue = @OptionValue" & _
                    " WHERE UserOptionsID = @UserOptionsID AND OptionDescription = @OptionDescription"
                Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                    Dim command As OleDbCommand = New OleDbCommand(SQLUpdate, connection)
                    command.CommandType = CommandType.Text
                    ' Bound in the order OptionValue, UserOptionsID, OptionDescription to match
                    ' the SET and WHERE placeholders.
                    command.Parameters.Add("@OptionValue", OleDbType.VarChar, 255).Value = userOption.OptionValue
                    command.Parameters.Add("@UserOptionsID", OleDbType.Integer).Value = userOptionsID
                    command.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = userOption.OptionDescription
                    connection.Open()
                    ' The update path returns the affected-row count, normally 1, not the key. The
                    ' value alone does not show which path ran.
                    Return Me.ExecuteNonQuery(command)
                End Using
            End If

        End Function

        ''' <summary>
        ''' Updates a row in the UserOptions table. Returns true if row updated.
        ''' </summary>
        ''' <param name="userOption">User Option</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function UpdateUserOption(ByVal userOption As UserOptionDetails) As Boolean

            ' Matches on UserID and OptionDescription, not on UserOptionsID. When no row exists,
            ' nothing is inserted and the result is False. InsertUserOption creates or updates.
            Const SQL As String = _
                "UPDATE UserOptions SET OptionValue = @OptionValue" & _
                " WHERE UserID = @UserID AND OptionDescription = @OptionDescription"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                ' OptionValue comes first because its placeholder is in the SET clause, ahead of
                ' the two WHERE placeholders.
                command.Parameters.Add("@OptionValue", OleDbType.VarChar, 255).Value = userOption.OptionValue
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userOption.UserID
                command.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = userOption.OptionDescription
                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function

        ''' <summary>
        ''' Deletes a row from the UserOptions table by primary key. Returns true if row deleted.
        ''' </summary>
        ''' <param name="userOptionsID">User Options ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DeleteUserOptionByID(ByVal userOptionsID As Integer) As Boolean

            Const SQL As String = "DELETE FROM UserOptions WHERE UserOptionsID = @UserOptionsID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserOptionsID", OleDbType.Integer).Value = userOptionsID
                connection.Open()
                ' The result is True only when the key matched a row.
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function

        ''' <summary>
        ''' Deletes a row from the UserOptions table by a foreign key. Returns true if row deleted.
        ''' </summary>
        ''' <param name="userID">User ID. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DeleteUserOptionByUserID(ByVal userID As Integer) As Boolean

            ' All options of this user are removed. The result is True only when the user had
            ' exactly one.
            Const SQL As String = "DELETE FROM UserOptions WHERE UserID = @UserID"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function

        ''' <summary>
        ''' Deletes a row from the UserOptions table. Returns true if row deleted.
        ''' </summary>
        ''' <param name="userID">User ID. Not nullable.</param>
        ''' <param name="optionDescription">Option Description. Not nullable.</param>
        ''' <returns>Return Value</returns>
        ''' <remarks></remarks>
        Public Overrides Function DeleteUserOptionByUserIDAndDescription(ByVal userID As Integer, ByVal optionDescription As String) As Boolean

            Const SQL As String = "DELETE FROM UserOptions WHERE UserID = @UserID AND OptionDescription = @OptionDescription"

            Using connection As OleDbConnection = New OleDbConnection(Me.ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
                command.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = optionDescription
                connection.Open()
                ' The result is True only when exactly one row matched the user and description.
                Return Me.ExecuteNonQuery(command) = 1
            End Using

        End Function


#End Region


    End Class
End Namespace
