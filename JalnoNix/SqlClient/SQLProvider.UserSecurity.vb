' Handles the SQL Server storage behind user security. It covers links between an outside system's
' user ID and a local UserID, per-user document and folder grants, per-user option values, and
' role membership lookups. Every method follows the same path: build parameterized SQL text, open
' a new SqlConnection inside a Using block, bind typed parameters, and run the command through the
' class's ExecuteReader or ExecuteNonQuery helpers. Rows are then turned into detail objects by
' the matching FromReader helper. The methods keep no fields of their own and each call opens and
' disposes its own connection, so they need no particular call order. The document, folder and
' option inserts read the new key with SELECT @@IDENTITY on the same connection straight after the
' insert.
Imports JalnoNix.SqlClient
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient

Namespace SqlClient

    Partial Public Class SQLProvider
        Inherits RSProvider

        ''' <summary>
        ''' Finds the single trusted-user link for a pair of system name and outside user ID and
        ''' maps it with GetTrustedUserFromReader. It returns Nothing when no row matches. The two
        ''' string parameters are bound with fixed lengths of 100 and 50 characters.
        ''' </summary>
        Public Overrides Function GetTrustedUserBySystemNameTrustedSystemUserID(ByVal systemName As String, ByVal trustedSystemUserID As String) As TrustedUserDetails

            Dim SQL As String
            Dim userDetails As TrustedUserDetails

            ' SELECT * hands every column of the row to GetTrustedUserFromReader, whatever columns
            ' that mapper reads.
            SQL = "SELECT * FROM TrustedUsers WHERE SystemName = @SystemName AND TrustedSystemUserID = @TrustedSystemUserID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@SystemName", SqlDbType.VarChar, 100).Value = systemName
                command.Parameters.Add("@TrustedSystemUserID", SqlDbType.VarChar, 50).Value = trustedSystemUserID

                connection.Open()
                ' CommandBehavior.SingleRow asks for only the first row, so if two rows share the
                ' same pair, only the first one reached is mapped.
                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If dr.Read() Then
                    userDetails = Me.GetTrustedUserFromReader(dr)
                Else
                    userDetails = Nothing
                End If

            End Using

            ' Both branches assign userDetails inside the Using block, so the value is always set
            ' here, and Nothing means no link was found.
            Return userDetails

        End Function

        ''' <summary>
        ''' Rewrites UserID and TrustedSystemUserID on the row whose ID equals trustedUser.ID and
        ''' leaves SystemName as it was. The result is True only when exactly one row was affected,
        ''' so an ID with no row gives False.
        ''' </summary>
        Public Overrides Function UpdateTrustedUser(trustedUser As TrustedUserDetails) As Boolean

            Dim SQL As String

            SQL = "UPDATE TrustedUsers SET " & _
                "UserID = @UserID, " & _
                "TrustedSystemUserID = @TrustedSystemUserID " & _
                "WHERE ID = @ID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = trustedUser.UserID
                command.Parameters.Add("@TrustedSystemUserID", SqlDbType.VarChar, 50).Value = trustedUser.TrustedSystemUserID
                command.Parameters.Add("@ID", SqlDbType.Int).Value = trustedUser.ID

                connection.Open()
                Return (Me.ExecuteNonQuery(command) = 1)

            End Using

        End Function

        Public Overrides Function InsertTrustedUser(trustedUser As TrustedUserDetails) As Integer

            Dim SQL As String

            SQL = "INSERT INTO TrustedUsers(SystemName, TrustedSystemUserID, UserID) " & _
                "VALUES (@SystemName, @TrustedSystemUserID, @UserID)"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@SystemName", SqlDbType.VarChar, 100).Value = trustedUser.SystemName
                command.Parameters.Add("@TrustedSystemUserID", SqlDbType.VarChar, 50).Value = trustedUser.TrustedSystemUserID
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = trustedUser.UserID

                connection.Open()
                Return Me.ExecuteNonQuery(command)

            End Using

        End Function

        ''' <summary>
        ''' Deletes one link by its ID. It returns True only when exactly one row was removed, and
        ''' False when no row had that ID.
        ''' </summary>
        Public Overrides Function DeleteTrustedUserByID(ID As Integer) As Boolean

            Dim SQL As String

            SQL = "DELETE FROM TrustedUsers WHERE ID = @ID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@ID", SqlDbType.Int).Value = ID

                connection.Open()
                Return (Me.ExecuteNonQuery(command) = 1)

            End Using

        End Function

        ''' <summary>
        ''' Deletes every link for a local user but returns True only when the count is exactly one.
        ''' For example, a user linked from two outside systems loses both rows and the method
        ''' reports False.
        ''' </summary>
        Public Overrides Function DeleteTrustedUserByUserID(userID As Integer) As Boolean

            Dim SQL As String

            SQL = "DELETE FROM TrustedUsers WHERE UserID = @UserID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                connection.Open()
                Return (Me.ExecuteNonQuery(command) = 1)

            End Using

        End Function

        ''' <summary>
        ''' Removes all links for one outside system. As with the other deletes, three matching rows
        ''' are all removed yet give False, because only a count of exactly 1 maps to True.
        ''' </summary>
        Public Overrides Function DeleteTrustedUserBySystemName(systemName As String) As Boolean

            Dim SQL As String

            SQL = "DELETE FROM TrustedUsers WHERE SystemName = @SystemName"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@SystemName", SqlDbType.VarChar, 100).Value = systemName

                connection.Open()
                Return (Me.ExecuteNonQuery(command) = 1)

            End Using

        End Function

        ''' <summary>
        ''' Decides existence purely by whether the reader yields a row for the system name and
        ''' outside user ID. The selected ID value itself is never read.
        ''' </summary>
        Public Overrides Function DoesTrustedUserExist(systemName As String, trustedSystemUserID As String) As Boolean

            Dim SQL As String
            Dim exists As Boolean = False

            SQL = "SELECT ID FROM TrustedUsers WHERE SystemName = @SystemName AND TrustedSystemUserID = @TrustedSystemUserID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@SystemName", SqlDbType.VarChar, 100).Value = systemName
                command.Parameters.Add("@TrustedSystemUserID", SqlDbType.VarChar, 50).Value = trustedSystemUserID

                connection.Open()
                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If dr.Read() Then

                    exists = True

                End If

                ' Returning from inside the Using block still disposes the connection on the way
                ' out.
                Return exists

            End Using

        End Function

        ''' <summary>
        ''' This overload also requires UserID to match, so True means this exact outside identity
        ''' is already linked to this local user, not just to someone.
        ''' </summary>
        Public Overrides Function DoesTrustedUserExist(systemName As String, trustedSystemUserID As String, userID As Integer) As Boolean

            Dim SQL As String
            Dim exists As Boolean = False

            SQL = "SELECT ID FROM TrustedUsers WHERE SystemName = @SystemName AND TrustedSystemUserID = @TrustedSystemUserID AND UserID = @UserID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@SystemName", SqlDbType.VarChar, 100).Value = systemName
                command.Parameters.Add("@TrustedSystemUserID", SqlDbType.VarChar, 50).Value = trustedSystemUserID
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                connection.Open()
                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If dr.Read() Then

                    exists = True

                End If

                Return exists

            End Using

        End Function

        ''' <summary>
        ''' Returns all document grant rows for one user, mapped by
        ''' GetUserDocumentSecurityCollectionFromReader. No SingleRow behavior is passed, so every
        ''' matching row reaches the mapper, and a user with no grants gets whatever that mapper
        ''' builds from an empty reader.
        ''' </summary>
        Public Overrides Function GetUserDocumentSecurityByUserID(userID As Integer) As List(Of UserDocumentSecurityDetails)

            Dim SQL As String

            SQL = "SELECT * FROM UserDocumentSecurity WHERE UserID = @UserID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                connection.Open()
                Return Me.GetUserDocumentSecurityCollectionFromReader(Me.ExecuteReader(command))

            End Using

        End Function

        ''' <summary>
        ''' Lists the folders that hold documents granted to the user. Each UserDocumentSecurity row
        ''' is joined to its report, and the report to its folder, yielding FolderID and ParentID. A
        ''' folder appears once per granted report, so two granted reports in folder 7 give two rows
        ''' for folder 7.
        ''' </summary>
        Public Overrides Function GetUserDocumentSecurityDS(userID As Integer) As DataSet

            Dim SQL As String = _
                "SELECT Folders.FolderID, Folders.ParentID " & _
                "FROM Folders " & _
                "INNER JOIN (UserDocumentSecurity " & _
                "INNER JOIN Reports " & _
                "ON UserDocumentSecurity.ReportID = Reports.ReportID) " & _
                "ON Folders.FolderID = Reports.FolderID " & _
                "WHERE UserDocumentSecurity.UserID = @UserID"

            Dim ds As New DataSet

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                connection.Open()

                ' Fill runs the command on the connection that is already open and places the
                ' result in a new table inside ds. The Using block then disposes the connection
                ' while the filled DataSet is returned.
                Dim adapter As New SqlDataAdapter(command)

                adapter.Fill(ds)

                Return ds

            End Using

        End Function

        ''' <summary>
        ''' Returns True when at least one grant row links this user to this report. DISTINCT folds
        ''' duplicate grants into one row, and only whether a row exists is checked.
        ''' </summary>
        Public Overrides Function IsUserAuthorizedToDocument(userID As Integer, reportID As Integer) As Boolean

            Dim SQL As String
            Dim isUserAuthorized As Boolean = False

            SQL = "SELECT DISTINCT UserID FROM UserDocumentSecurity WHERE UserID = @UserID AND ReportID = @ReportID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportID

                connection.Open()
                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If dr.Read() Then
                    isUserAuthorized = True
                End If

                Return isUserAuthorized

            End Using

        End Function

        ''' <summary>
        ''' Adds a document grant and returns the new row's identity value. ModifiedBy is bound as
        ''' VarChar with no length, so ADO.NET takes the parameter size from the string value.
        ''' </summary>
        Public Overrides Function InsertUserDocumentSecurity(userDocumentSecurity As UserDocumentSecurityDetails) As Integer

            Dim SQL As String

            SQL = "INSERT INTO UserDocumentSecurity(UserID, ReportID, ModifiedBy, ModifiedDate) " & _
                "VALUES (@UserID, @ReportID, @ModifiedBy, @ModifiedDate)"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userDocumentSecurity.UserID
                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = userDocumentSecurity.ReportID
                command.Parameters.Add("@ModifiedBy", SqlDbType.VarChar).Value = userDocumentSecurity.ModifiedBy
                command.Parameters.Add("@ModifiedDate", SqlDbType.DateTime).Value = userDocumentSecurity.ModifiedDate

                connection.Open()
                Me.ExecuteNonQuery(command)

                ' SELECT @@IDENTITY runs as a second command on the same open connection, because
                ' @@IDENTITY reports the last identity generated in that session. The value comes
                ' back as a decimal, and CInt converts it to Integer.
                Return CInt(New SqlCommand("SELECT @@IDENTITY", connection).ExecuteScalar())

            End Using

        End Function

        ''' <summary>
        ''' Removes the grant for one user and report pair. It returns True only when exactly one
        ''' row was deleted; a missing grant gives False.
        ''' </summary>
        Public Overrides Function DeleteUserDocumentSecurityByUserIDAndReportID(userID As Integer, reportID As Integer) As Boolean

            Dim SQL As String

            SQL = "DELETE FROM UserDocumentSecurity WHERE UserID = @UserID AND ReportID = @ReportID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportID

                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1

            End Using

        End Function

        ''' <summary>
        ''' Clears every document grant for a user. Zero or several deleted rows both give False,
        ''' since only a count of 1 is reported as True.
        ''' </summary>
        Public Overrides Function DeleteUserDocumentSecurityByUserID(userID As Integer) As Boolean

            Dim SQL As String

            SQL = "DELETE FROM UserDocumentSecurity WHERE UserID = @UserID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1

            End Using

        End Function

        ''' <summary>
        ''' Clears every grant on one report. For example, a report granted to four users loses all
        ''' four rows and the method returns False.
        ''' </summary>
        Public Overrides Function DeleteUserDocumentSecurityByReportID(reportID As Integer) As Boolean

            Dim SQL As String

            SQL = "DELETE FROM UserDocumentSecurity WHERE ReportID = @ReportID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportID

                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1

            End Using

        End Function

        ''' <summary>
        ''' Returns all folder grant rows for one user, mapped by
        ''' GetUserFolderSecurityCollectionFromReader from an unrestricted reader.
        ''' </summary>
        Public Overrides Function GetUserFolderSecurityByUserID(userID As Integer) As List(Of UserFolderSecurityDetails)

            Dim SQL As String

            SQL = "SELECT * FROM UserFolderSecurity WHERE UserID = @UserID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                connection.Open()
                Return Me.GetUserFolderSecurityCollectionFromReader(Me.ExecuteReader(command))

            End Using

        End Function

        ''' <summary>
        ''' Returns FolderID and ParentID for each folder granted directly to the user. Unlike
        ''' GetUserDocumentSecurityDS, the folder comes from the grant row itself rather than
        ''' through a report. The INNER JOIN drops any grant whose FolderID has no row in Folders.
        ''' </summary>
        Public Overrides Function GetUserFolderSecurityDS(userID As Integer) As DataSet

            Dim SQL As String = _
                "SELECT UserFolderSecurity.FolderID, Folders.ParentID " & _
                "FROM UserFolderSecurity " & _
                "INNER JOIN Folders " & _
                "ON UserFolderSecurity.FolderID = Folders.FolderID " & _
                "WHERE UserFolderSecurity.UserID = @UserID"

            Dim ds As New DataSet

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                connection.Open()

                Dim adapter As New SqlDataAdapter(command)

                adapter.Fill(ds)

                Return ds

            End Using

        End Function

        ''' <summary>
        ''' Returns True when any folder grant links this user to this folder; DISTINCT and
        ''' SingleRow reduce the check to whether a row exists.
        ''' </summary>
        Public Overrides Function IsUserAuthorizedToFolder(userID As Integer, folderID As Integer) As Boolean

            Dim SQL As String
            Dim isUserAuthorized As Boolean = False

            SQL = "SELECT DISTINCT UserID FROM UserFolderSecurity WHERE UserID = @UserID AND FolderID = @FolderID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
                command.Parameters.Add("@FolderID", SqlDbType.Int).Value = folderID

                connection.Open()
                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If dr.Read() Then
                    isUserAuthorized = True
                End If

                Return isUserAuthorized

            End Using

        End Function

        Public Overrides Function InsertUserFolderSecurity(userFolderSecurity As UserFolderSecurityDetails) As Integer

            Dim SQL As String

            SQL = "INSERT INTO UserFolderSecurity(UserID, FolderID, ModifiedBy, ModifiedDate) " & _
                "VALUES (@UserID, @FolderID, @ModifiedBy, @ModifiedDate)"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userFolderSecurity.UserID
                command.Parameters.Add("@FolderID", SqlDbType.Int).Value = userFolderSecurity.FolderID
                command.Parameters.Add("@ModifiedBy", SqlDbType.VarChar).Value = userFolderSecurity.ModifiedBy
                command.Parameters.Add("@ModifiedDate", SqlDbType.DateTime).Value = userFolderSecurity.ModifiedDate

                connection.Open()
                Me.ExecuteNonQuery(command)

                ' The identity query must use this same connection, since a new connection would
                ' be a different session with its own @@IDENTITY.
                Return CInt(New SqlCommand("SELECT @@IDENTITY", connection).ExecuteScalar())

            End Using

        End Function

        ''' <summary>
        ''' Removes one user and folder grant. It returns True only when exactly one row was
        ''' deleted.
        ''' </summary>
        Public Overrides Function DeleteUserFolderSecurityByUserIDAndFolderID(userID As Integer, folderID As Integer) As Boolean

            Dim SQL As String

            SQL = "DELETE FROM UserFolderSecurity WHERE UserID = @UserID AND FolderID = @FolderID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
                command.Parameters.Add("@FolderID", SqlDbType.Int).Value = folderID

                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1

            End Using

        End Function

        ''' <summary>
        ''' Clears every folder grant for a user; more than one deleted row still yields False.
        ''' </summary>
        Public Overrides Function DeleteUserFolderSecurityByUserID(userID As Integer) As Boolean

            Dim SQL As String

            SQL = "DELETE FROM UserFolderSecurity WHERE UserID = @UserID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1

            End Using

        End Function

        ''' <summary>
        ''' Clears every grant on one folder. Three users granted that folder means three rows
        ''' removed and a result of False.
        ''' </summary>
        Public Overrides Function DeleteUserFolderSecurityByFolderID(folderID As Integer) As Boolean

            Dim SQL As String

            SQL = "DELETE FROM UserFolderSecurity WHERE FolderID = @FolderID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@FolderID", SqlDbType.Int).Value = folderID

                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1

            End Using

        End Function

        ''' <summary>
        ''' Returns all option rows for a user, sorted by the Folder column before
        ''' GetUserOptionCollectionFromReader maps them.
        ''' </summary>
        Public Overrides Function GetUserOptionsByUserID(userID As Integer) As List(Of UserOptionDetails)

            Dim SQL As String

            SQL = "SELECT * FROM UserOptions WHERE UserID = @UserID ORDER BY Folder"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                connection.Open()
                Return Me.GetUserOptionCollectionFromReader(Me.ExecuteReader(command))

            End Using

        End Function

        ''' <summary>
        ''' Loads one option by its UserOptionsID key and returns Nothing when no row has that key.
        ''' </summary>
        Public Overrides Function GetUserOptionByID(userOptionsID As Integer) As UserOptionDetails

            Dim SQL As String
            Dim uod As UserOptionDetails

            SQL = "SELECT * FROM UserOptions WHERE UserOptionsID = @UserOptionsID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserOptionsID", SqlDbType.Int).Value = userOptionsID

                connection.Open()
                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If dr.Read() Then

                    uod = Me.GetUserOptionFromReader(dr)

                Else

                    uod = Nothing

                End If

            End Using

            Return uod

        End Function

        ''' <summary>
        ''' Reads one option value by user and description. It returns String.Empty when no row
        ''' exists, and also when OptionValue is DBNull, because DBNull's ToString gives an empty
        ''' string. So a missing option and an empty value look the same to the caller.
        ''' </summary>
        Public Overrides Function GetUserOptionValueByUserIDAndDescription(userID As Integer, optionDescription As String) As String

            Dim SQL As String

            SQL = "SELECT OptionValue FROM UserOptions WHERE UserID = @UserID AND OptionDescription = @OptionDescription"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
                command.Parameters.Add("@OptionDescription", SqlDbType.VarChar, 500).Value = optionDescription

                connection.Open()
                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If dr.Read() Then

                    ' Returning from inside both branches still runs the Using cleanup, so the
                    ' connection is disposed either way.
                    Return dr("OptionValue").ToString()

                Else

                    Return String.Empty

                End If

            End Using

        End Function

        ''' <summary>
        ''' Inserts or updates an option keyed by UserID and OptionDescription. The method first
        ''' looks for an existing row, then inserts when none is found or updates that row's
        ''' OptionValue when one is. The return value changes meaning between branches: a new option
        ''' returns its identity, say 42, while an existing one returns the update's ExecuteNonQuery
        ''' result, typically 1.
        ''' </summary>
        Public Overrides Function InsertUserOption(userOption As UserOptionDetails) As Integer

            Dim SQL As String
            ' exists ends as 0 or 1, since the reader is read only once.
            Dim exists As Integer = 0
            Dim userOptionsID As Integer = 0

            'first, do a check to see if the record already exists...

            SQL = "SELECT * FROM UserOptions WHERE UserID = @UserID AND OptionDescription = @OptionDescription"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userOption.UserID
                command.Parameters.Add("@OptionDescription", SqlDbType.VarChar, 500).Value = userOption.OptionDescription

                connection.Open()
                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If dr.Read() Then

                    exists = exists + 1
                    ' The found row's key is kept for the update branch. The lookup connection is
                    ' disposed when this Using block ends, before either write opens its own
                    ' connection.
                    userOptionsID = CInt(dr("UserOptionsID"))

                End If

            End Using

            ' The branch depends only on whether the lookup returned a row; both paths bind
            ' OptionValue with a 500-character length.
            If exists = 0 Then

                'the record does not yet exist, so insert it...

                SQL = "INSERT INTO UserOptions(UserID, OptionDescription, OptionValue) " & _
                    "VALUES (@UserID, @OptionDescription, @OptionValue)"

                Using connection As New SqlConnection(ConnectionString)

                    Dim command As New SqlCommand(SQL, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@UserID", SqlDbType.Int).Value = userOption.UserID
                    command.Parameters.Add("@OptionDescription", SqlDbType.VarChar, 500).Value = userOption.OptionDescription
                    command.Parameters.Add("@OptionValue", SqlDbType.VarChar, 500).Value = userOption.OptionValue

                    connection.Open()
                    Me.ExecuteNonQuery(command)

                    ' The new UserOptionsID is read with @@IDENTITY on the insert's own
                    ' connection, as in the other insert methods.
                    Return CInt(New SqlCommand("SELECT @@IDENTITY", connection).ExecuteScalar())

                End Using

            Else

                'the record exists, so update it...

                SQL = "UPDATE UserOptions SET " & _
                    "OptionValue = @OptionValue " & _
                    "WHERE UserOptionsID = @UserOptionsID AND OptionDescription = @OptionDescription"

                ' The update targets the row by the UserOptionsID found above and repeats the
                ' OptionDescription condition, which that row already satisfies.
                Using connection As New SqlConnection(ConnectionString)

                    Dim command As New SqlCommand(SQL, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@OptionValue", SqlDbType.VarChar, 500).Value = userOption.OptionValue
                    command.Parameters.Add("@UserOptionsID", SqlDbType.Int).Value = userOptionsID
                    command.Parameters.Add("@OptionDescription", SqlDbType.VarChar, 500).Value = userOption.OptionDescription

                    connection.Open()
                    Return Me.ExecuteNonQuery(command)

                End Using

            End If

        End Function

        ''' <summary>
        ''' Updates the value by UserID and OptionDescription rather than by key, and never inserts.
        ''' A missing option therefore returns False, unlike InsertUserOption, which would create
        ''' it. True requires exactly one changed row.
        ''' </summary>
        Public Overrides Function UpdateUserOption(userOption As UserOptionDetails) As Boolean

            Dim SQL As String

            SQL = "UPDATE UserOptions SET " & _
                "OptionValue = @OptionValue " & _
                "WHERE UserID = @UserID AND OptionDescription = @OptionDescription"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@OptionValue", SqlDbType.VarChar, 500).Value = userOption.OptionValue
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userOption.UserID
                command.Parameters.Add("@OptionDescription", SqlDbType.VarChar, 500).Value = userOption.OptionDescription

                connection.Open()
                Return (Me.ExecuteNonQuery(command) = 1)

            End Using

        End Function

        ''' <summary>
        ''' Deletes one option by key and returns True only when exactly one row was removed.
        ''' </summary>
        Public Overrides Function DeleteUserOptionByID(userOptionsID As Integer) As Boolean

            Dim SQL As String

            SQL = "DELETE FROM UserOptions WHERE UserOptionsID = @UserOptionsID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserOptionsID", SqlDbType.Int).Value = userOptionsID

                connection.Open()
                Return (Me.ExecuteNonQuery(command) = 1)

            End Using

        End Function

        ''' <summary>
        ''' Deletes all options for a user. A user with several options loses them all but gets
        ''' False, because only a count of 1 is True.
        ''' </summary>
        Public Overrides Function DeleteUserOptionByUserID(userID As Integer) As Boolean

            Dim SQL As String

            SQL = "DELETE FROM UserOptions WHERE UserID = @UserID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                connection.Open()
                Return (Me.ExecuteNonQuery(command) = 1)

            End Using

        End Function

        ''' <summary>
        ''' Deletes the option matching a user and description. A duplicate pair would remove both
        ''' rows and return False.
        ''' </summary>
        Public Overrides Function DeleteUserOptionByUserIDAndDescription(userID As Integer, optionDescription As String) As Boolean

            Dim SQL As String

            SQL = "DELETE FROM UserOptions WHERE UserID = @UserID AND OptionDescription = @OptionDescription"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
                command.Parameters.Add("@OptionDescription", SqlDbType.VarChar, 500).Value = optionDescription

                connection.Open()
                Return (Me.ExecuteNonQuery(command) = 1)

            End Using

        End Function

        ''' <summary>
        ''' Returns every role membership row for one role, mapped by
        ''' GetUserRoleCollectionFromReader.
        ''' </summary>
        Public Overrides Function GetUserRolesByRoleID(roleID As Integer) As List(Of UserRoleDetails)

            Dim SQL As String

            SQL = "SELECT * FROM UserRoles WHERE RoleID = @RoleID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID

                connection.Open()
                Return Me.GetUserRoleCollectionFromReader(Me.ExecuteReader(command))

            End Using

        End Function

        ''' <summary>
        ''' Returns every role membership row for one user, through the same mapper as the
        ''' role-based lookup.
        ''' </summary>
        Public Overrides Function GetUserRolesByUserID(userID As Integer) As List(Of UserRoleDetails)

            Dim SQL As String

            SQL = "SELECT * FROM UserRoles WHERE UserID = @UserID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                connection.Open()
                Return Me.GetUserRoleCollectionFromReader(Me.ExecuteReader(command))

            End Using

        End Function

        ''' <summary>
        ''' Keeps only rows whose AssignedUserID is above zero. Rows with 0, a negative value or
        ''' NULL are excluded, since NULL &gt; 0 does not evaluate true in SQL.
        ''' </summary>
        Public Overrides Function GetAssignedUsersByRoleID(roleID As Integer) As List(Of UserRoleDetails)

            Dim SQL As String

            SQL = "SELECT * FROM UserRoles WHERE AssignedUserID > 0 AND RoleID = @RoleID"

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID

                connection.Open()
                Return Me.GetUserRoleCollectionFromReader(Me.ExecuteReader(command))

            End Using

        End Function

    End Class

End Namespace
