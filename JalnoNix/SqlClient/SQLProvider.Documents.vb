' Provides the SQL Server data access for reports, their options and database connections, the
' report viewer print mode and security roles, reading and writing the ReportDatabaseConnection,
' ReportOptions, Reports, ReportViewerOptions and Roles tables. Each method opens its own
' SqlConnection from Me.ConnectionString inside a Using block and builds a text SqlCommand, with
' parameters wherever it takes input. It then runs that command through the inherited
' ExecuteReader or ExecuteNonQuery helpers. Lookups turn rows into details objects through the
' Get...FromReader helpers and return Nothing, an empty string or whatever list those helpers
' build when nothing matches. New rows report their key by reading @@IDENTITY on the same
' connection, and most updates and deletes report success as exactly one affected row. No state is
' kept between calls apart from the connection string, so the methods can be called in any order.
Imports System.Data.SqlClient

Namespace SqlClient

    Partial Public Class SQLProvider
        Inherits RSProvider


#Region "Report Database Connections"

        ''' <summary>
        ''' Looks up one connection slot of a report by the ReportID and ConnectionIndex pair, and
        ''' also returns the report's Title because of the join to Reports. The INNER JOIN drops a
        ''' connection row whose report no longer exists, so in that case this returns Nothing, just
        ''' as it does when the pair is unknown.
        ''' </summary>
        Public Overrides Function GetReportDatabaseConnectionByReportID(ByVal reportID As Integer, ByVal connectionIndex As Integer) As ReportDatabaseConnectionDetails

            Const sql As String = "SELECT ReportDatabaseConnection.*, Reports.Title FROM ReportDatabaseConnection INNER JOIN Reports ON ReportDatabaseConnection.ReportID = Reports.ReportID WHERE ReportDatabaseConnection.ReportID = @ReportID AND ConnectionIndex = @ConnectionIndex"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportID
                command.Parameters.Add("@ConnectionIndex", SqlDbType.Int).Value = connectionIndex

                connection.Open()

                ' SingleRow asks the provider for at most one row, so if several rows share the
                ' pair only the first is mapped.
                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If dr.Read() Then
                    ' Returning from inside the Using still disposes the connection before the
                    ' caller receives the details object.
                    Return GetReportDatabaseConnectionFromReader(dr)
                End If

                Return Nothing
            End Using

        End Function


        ''' <summary>
        ''' Checks the same ReportID and ConnectionIndex pair as
        ''' GetReportDatabaseConnectionByReportID but without joining Reports. It can therefore
        ''' return True for a connection row whose report row is gone, while the getter returns
        ''' Nothing for that pair.
        ''' </summary>
        Public Overrides Function DoesReportDatabaseConnectionExist(ByVal reportID As Integer, ByVal connectionIndex As Integer) As Boolean

            Const sql As String = "Select * From ReportDatabaseConnection Where ReportID = @ReportID And ConnectionIndex = @ConnectionIndex"

            Dim doesReportDBConnectionExist As Boolean = False

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportID
                command.Parameters.Add("@ConnectionIndex", SqlDbType.Int).Value = connectionIndex

                connection.Open()

                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If dr.Read() Then
                    doesReportDBConnectionExist = True
                End If

                Return doesReportDBConnectionExist
            End Using

        End Function


        ''' <summary>
        ''' Adds one report-to-connection mapping for the given slot and returns the identity value
        ''' of the new row.
        ''' </summary>
        Public Overrides Function InsertReportDatabaseConnection(ByVal reportDatabaseConnection As ReportDatabaseConnectionDetails) As Integer

            Const sql As String = "INSERT INTO ReportDatabaseConnection(ReportID, ConnectionID, ConnectionIndex) VALUES (@ReportID, @ConnectionID, @ConnectionIndex)"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportDatabaseConnection.ReportID
                command.Parameters.Add("@ConnectionID", SqlDbType.Int).Value = reportDatabaseConnection.ConnectionID
                command.Parameters.Add("@ConnectionIndex", SqlDbType.Int).Value = reportDatabaseConnection.ConnectionIndex

                connection.Open()

                Me.ExecuteNonQuery(command)

                ' The identity is read with a second command on the same open connection because
                ' @@IDENTITY belongs to the session; a new connection would not see the value
                ' produced by this insert.
                Return CType(New SqlCommand("Select @@IDENTITY", connection).ExecuteScalar(), Integer)
            End Using

        End Function

        ''' <summary>
        ''' Only ConnectionID changes, while ReportID and ConnectionIndex pick the row. The result
        ''' is True only when exactly one row matched, so an unknown slot returns False and nothing
        ''' is inserted.
        ''' </summary>
        Public Overrides Function UpdateReportDatabaseConnectionByReportID(ByVal reportDatabaseConnection As ReportDatabaseConnectionDetails) As Boolean

            Const sql As String = "UPDATE ReportDatabaseConnection Set ConnectionID = @ConnectionID WHERE ReportID = @ReportID And ConnectionIndex = @ConnectionIndex"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ConnectionID", SqlDbType.Int).Value = reportDatabaseConnection.ConnectionID
                command.Parameters.Add("@ConnectionIndex", SqlDbType.Int).Value = reportDatabaseConnection.ConnectionIndex
                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportDatabaseConnection.ReportID

                connection.Open()

                Dim cmdresult As Integer = ExecuteNonQuery(command)

                Return (cmdresult = 1)
            End Using

        End Function

        ''' <summary>
        ''' Removes every connection mapping of the report in one statement. Because the count is
        ''' compared with 1, a report with three mappings loses all of them but still returns False,
        ''' and a report with none also returns False.
        ''' </summary>
        Public Overrides Function DeleteReportDatabaseConnectionByReportID(ByVal reportID As Integer) As Boolean

            Const sql As String = "DELETE FROM ReportDatabaseConnection WHERE ReportID = @ReportID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportID

                connection.Open()

                Dim cmdresult As Integer = ExecuteNonQuery(command)

                Return (cmdresult = 1)
            End Using

        End Function

        ''' <summary>
        ''' Same rule keyed by connection: every report using this connection loses that mapping.
        ''' True means exactly one row was removed.
        ''' </summary>
        Public Overrides Function DeleteReportDatabaseConnectionByConnectionID(ByVal connectionID As Integer) As Boolean

            Const sql As String = "DELETE FROM ReportDatabaseConnection WHERE ConnectionID = @ConnectionID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ConnectionID", SqlDbType.Int).Value = connectionID

                connection.Open()

                Dim cmdresult As Integer = ExecuteNonQuery(command)

                Return (cmdresult = 1)
            End Using

        End Function

#End Region

#Region "Report Options"

        ''' <summary>
        ''' Returns all option rows of the report through GetDocumentOptionCollectionFromReader. The
        ''' reader is handed over open, and the connection closes only when the Using ends after
        ''' that helper returns.
        ''' </summary>
        Public Overrides Function GetReportOptionsByReportID(ByVal reportID As Integer) As List(Of DocumentOptionDetails)

            Const sql As String = "Select * FROM ReportOptions WHERE ReportID = @ReportID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportID

                connection.Open()

                Dim dr As IDataReader = Me.ExecuteReader(command)

                Return GetDocumentOptionCollectionFromReader(dr)

            End Using

        End Function

        ''' <summary>
        ''' Looks up an option by its own key column ReportOptionsID and returns Nothing when no row
        ''' carries that key.
        ''' </summary>
        Public Overrides Function GetReportOptionByID(ByVal reportOptionID As Integer) As DocumentOptionDetails

            Const sql As String = "Select * FROM ReportOptions WHERE ReportOptionsID = @ReportOptionID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportOptionID", SqlDbType.Int).Value = reportOptionID

                connection.Open()

                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If dr.Read() Then
                    Return GetDocumentOptionFromReader(dr)
                End If

                Return Nothing
            End Using

        End Function

        ''' <summary>
        ''' Returns the OptionValue text of the first row matching the report and description, or
        ''' String.Empty when none matches. A matching row whose OptionValue is NULL also gives an
        ''' empty string, because DBNull.ToString() returns String.Empty, so callers cannot tell the
        ''' two cases apart.
        ''' </summary>
        Public Overrides Function GetReportOptionValueByReportIDAndDescription(ByVal reportID As Integer, ByVal optionDescription As String) As String

            Const sql As String = "Select OptionValue FROM ReportOptions WHERE ReportID = @ReportID And OptionDescription = @OptionDescription"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportID
                command.Parameters.Add("@OptionDescription", SqlDbType.VarChar, 500).Value = optionDescription

                connection.Open()

                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If dr.Read() Then
                    Return dr("OptionValue").ToString()
                End If

                Return String.Empty
            End Using

        End Function

        ''' <summary>
        ''' Works as insert-or-update keyed on ReportID plus OptionDescription. A first query looks
        ''' for an existing option; the method then either inserts a new row and returns its
        ''' identity, or overwrites that row's OptionValue and returns the affected-row count. For
        ''' example, a new option might return 42, while changing an existing option returns 1.
        ''' </summary>
        Public Overrides Function InsertReportOption(ByVal reportOption As DocumentOptionDetails) As Integer

            Dim sql As String = "Select * FROM ReportOptions WHERE ReportID = @ReportID And OptionDescription = @OptionDescription"
            ' nRecords can only end as 0 or 1 because only the first matching row is read, and
            ' nRecordId keeps that row's ReportOptionsID for the update branch.
            Dim nRecords As Integer = 0
            Dim nRecordId As Integer = 0

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportOption.ReportID
                command.Parameters.Add("@OptionDescription", SqlDbType.VarChar, 500).Value = reportOption.OptionDescription

                connection.Open()

                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If dr.Read() Then
                    nRecords = nRecords + 1
                    ' CType would fail here if ReportOptionsID came back as DBNull, so the column
                    ' is expected to be non-null.
                    nRecordId = (CType(dr("ReportOptionsID"), Integer))
                End If

            End Using

            ' The lookup connection has already closed, so the check and the write are two
            ' separate round trips on two connections with no transaction joining them.
            If nRecords = 0 Then
                ' A SqlCommand can hold only one statement text, so the variable sql is reused and
                ' a fresh command and connection are built for the write.
                sql = "INSERT INTO ReportOptions(ReportID, OptionDescription, OptionValue) VALUES (@ReportID, @OptionDescription, @OptionValue)"
                Using connection As New SqlConnection(Me.ConnectionString)
                    Dim command As New SqlCommand(sql, connection)
                    command.CommandType = CommandType.Text

                    command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportOption.ReportID
                    command.Parameters.Add("@OptionDescription", SqlDbType.VarChar, 500).Value = reportOption.OptionDescription
                    command.Parameters.Add("@OptionValue", SqlDbType.VarChar, 500).Value = reportOption.OptionValue

                    connection.Open()

                    Me.ExecuteNonQuery(command)

                    ' As in the other inserts, @@IDENTITY must be read on this same connection to
                    ' get the value from this insert.
                    Return CType(New SqlCommand("Select @@IDENTITY", connection).ExecuteScalar(), Integer)
                End Using
            Else
                ' Updates by the key found above, so only OptionValue changes; ReportID and
                ' OptionDescription keep their stored values.
                sql = "UPDATE ReportOptions Set OptionValue = @OptionValue WHERE ReportOptionsID = @ReportOptionsID"
                Using connection As New SqlConnection(Me.ConnectionString)
                    Dim command As New SqlCommand(sql, connection)
                    command.CommandType = CommandType.Text

                    command.Parameters.Add("@OptionValue", SqlDbType.VarChar, 500).Value = reportOption.OptionValue
                    command.Parameters.Add("@ReportOptionsID", SqlDbType.Int).Value = nRecordId

                    connection.Open()

                    ' On this branch the caller receives ExecuteNonQuery's row count, normally 1,
                    ' and not the option's key.
                    Return (ExecuteNonQuery(command))

                End Using
            End If

        End Function

        ''' <summary>
        ''' Updates by ReportID and description rather than by key. The result is True only when
        ''' exactly one row matched, so a missing option returns False and no row is created;
        ''' InsertReportOption is the method that creates the row when it is absent.
        ''' </summary>
        Public Overrides Function UpdateReportOption(ByVal reportOption As DocumentOptionDetails) As Boolean

            Const sql As String = "UPDATE ReportOptions Set OptionValue = @OptionValue WHERE ReportID = @ReportID And OptionDescription = @OptionDescription"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@OptionValue", SqlDbType.VarChar, 500).Value = reportOption.OptionValue
                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportOption.ReportID
                command.Parameters.Add("@OptionDescription", SqlDbType.VarChar, 500).Value = reportOption.OptionDescription

                connection.Open()

                Dim cmdresult As Integer = ExecuteNonQuery(command)

                Return (cmdresult = 1)
            End Using

        End Function

        ''' <summary>
        ''' Deletes by key, so True means that the option existed and was removed.
        ''' </summary>
        Public Overrides Function DeleteReportOptionByID(ByVal reportOptionID As Integer) As Boolean

            Const sql As String = "DELETE FROM ReportOptions WHERE ReportOptionsID = @ReportOptionID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportOptionID", SqlDbType.Int).Value = reportOptionID

                connection.Open()

                Dim cmdresult As Integer = ExecuteNonQuery(command)

                Return (cmdresult = 1)
            End Using

        End Function

        ''' <summary>
        ''' Removes all options of the report at once, yet returns True only when exactly one row
        ''' went. Two removed options therefore return False, and so does a report with no options.
        ''' </summary>
        Public Overrides Function DeleteReportOptionByDocID(ByVal reportID As Integer) As Boolean

            Const sql As String = "DELETE FROM ReportOptions WHERE ReportID = @ReportID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportID

                connection.Open()

                Dim cmdresult As Integer = ExecuteNonQuery(command)

                Return (cmdresult = 1)
            End Using

        End Function

        ''' <summary>
        ''' Deletes by report and description. If several rows share that description, all of them
        ''' are removed and the result is False.
        ''' </summary>
        Public Overrides Function DeleteReportOptionByReportIDAndDescription(ByVal reportID As Integer, ByVal optionDescription As String) As Boolean

            Const sql As String = "DELETE FROM ReportOptions WHERE ReportID = @ReportID And OptionDescription = @OptionDescription"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportID
                command.Parameters.Add("@OptionDescription", SqlDbType.VarChar, 500).Value = optionDescription

                connection.Open()

                Dim cmdresult As Integer = ExecuteNonQuery(command)

                Return (cmdresult = 1)
            End Using

        End Function

#End Region

#Region "Documents"

        ''' <summary>
        ''' Selects only ReportID because the method needs to know whether a row exists, not what it
        ''' contains.
        ''' </summary>
        Public Overrides Function doesDocumentExist(ByVal reportID As Integer) As Boolean

            Const sql As String = "Select ReportID FROM Reports WHERE ReportID = @ReportID"

            Dim doesDocExist As Boolean = False

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportID

                connection.Open()

                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If dr.Read() Then
                    doesDocExist = True
                End If

                Return doesDocExist
            End Using

        End Function

        ''' <summary>
        ''' Checks for a report already registered under this folder and file name. Whether FileName
        ''' matches regardless of case follows the column's collation in SQL Server.
        ''' </summary>
        Public Overrides Function HasReportBeenPublished(ByVal folderID As Integer, ByVal fileName As String) As Boolean

            Const sql As String = "Select ReportID FROM Reports WHERE FolderID = @FolderID And FileName = @FileName"

            Dim hasDocBeenPublished As Boolean = False

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@FolderID", SqlDbType.Int).Value = folderID
                command.Parameters.Add("@FileName", SqlDbType.VarChar, 255).Value = fileName

                connection.Open()

                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If dr.Read() Then
                    hasDocBeenPublished = True
                End If

                Return hasDocBeenPublished
            End Using

        End Function

        ''' <summary>
        ''' Reads the full Reports row and maps it with GetDocumentFromReader, returning Nothing for
        ''' an unknown ID.
        ''' </summary>
        Public Overrides Function GetDocumentByID(ByVal docID As Integer) As DocumentDetails

            Const sql As String = "Select * FROM Reports WHERE ReportID = @ReportID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = docID

                connection.Open()

                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If dr.Read() Then
                    Return GetDocumentFromReader(dr)
                End If

                Return Nothing
            End Using

        End Function

        ''' <summary>
        ''' Returns the reports whose FolderID equals the argument, built by
        ''' GetDocumentCollectionFromReader. Only that exact folder ID is matched.
        ''' </summary>
        Public Overrides Function GetDocumentByFolderID(ByVal folderID As Integer) As List(Of DocumentDetails)

            Const sql As String = "Select * FROM Reports WHERE FolderID = @FolderID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@FolderID", SqlDbType.Int).Value = folderID

                connection.Open()
                Dim dr As IDataReader = Me.ExecuteReader(command)

                Return GetDocumentCollectionFromReader(dr)
            End Using

        End Function

        ''' <summary>
        ''' Follows user to UserRoles to role, then to the FolderSecurity rows of that role, then to
        ''' the folder and the report. The result is True when any one of the user's roles has a
        ''' FolderSecurity row for the report's folder. Rights belong to the folder, so moving a
        ''' report with UpdateDocumentFolderForMove changes who can run it.
        ''' </summary>
        Public Overrides Function DoesUserHavePermissionsToRunDocument(ByVal reportID As Integer, ByVal userID As Integer) As Boolean

            Const sql As String = "Select Reports.ReportID FROM (UserRoles INNER JOIN FolderSecurity On UserRoles.RoleID = FolderSecurity.RoleID) INNER JOIN Reports On FolderSecurity.FolderID = Reports.FolderID WHERE (Reports.ReportID = @ReportID ) And (UserRoles.UserID = @UserID)"

            Dim doesUserHavePermsToRunDoc As Boolean = False

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportID
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                connection.Open()

                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If dr.Read() Then
                    doesUserHavePermsToRunDoc = True
                End If

                Return doesUserHavePermsToRunDoc
            End Using

        End Function

        ''' <summary>
        ''' Inserts a report row and returns its identity. Description, Author, AuthorContact,
        ''' Viewer and ModifiedBy are stored as NULL when empty or only whitespace, so an Author of
        ''' three spaces becomes NULL, while FileName, Title and ReportType are stored as given.
        ''' Those five properties must not be Nothing, because Trim is called on each of them.
        ''' </summary>
        Public Overrides Function InsertDocument(ByVal document As DocumentDetails) As Integer

            Const sql As String = "INSERT INTO Reports (FolderID, FileName, Title, Description, ReportType, Author, AuthorContact, Viewer, Active, ModifiedBy, ModifiedDate) VALUES (@FolderID, @FileName, @Title, @Description, @ReportType, @Author, @AuthorContact, @Viewer, @Active, @ModifiedBy, @ModifiedDate)"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@FolderID", SqlDbType.Int).Value = document.FolderID
                command.Parameters.Add("@FileName", SqlDbType.VarChar, 255).Value = document.FileName
                command.Parameters.Add("@Title", SqlDbType.VarChar, 255).Value = document.Title

                If document.Description.Trim().Length > 0 Then
                    ' Description is bound as VarChar without a size, so the parameter takes its
                    ' length from the value instead of a fixed limit like the other text columns.
                    command.Parameters.Add("@Description", SqlDbType.VarChar).Value = document.Description
                Else
                    command.Parameters.Add("@Description", SqlDbType.VarChar).Value = System.DBNull.Value
                End If

                command.Parameters.Add("@ReportType", SqlDbType.VarChar, 50).Value = document.ReportType

                If document.Author.Trim().Length > 0 Then
                    command.Parameters.Add("@Author", SqlDbType.VarChar, 255).Value = document.Author
                Else
                    command.Parameters.Add("@Author", SqlDbType.VarChar, 255).Value = System.DBNull.Value
                End If

                If document.AuthorContact.Trim().Length > 0 Then
                    command.Parameters.Add("@AuthorContact", SqlDbType.VarChar, 255).Value = document.AuthorContact
                Else
                    command.Parameters.Add("@AuthorContact", SqlDbType.VarChar, 255).Value = System.DBNull.Value
                End If

                If document.Viewer.Trim().Length > 0 Then
                    command.Parameters.Add("@Viewer", SqlDbType.VarChar, 50).Value = document.Viewer
                Else
                    command.Parameters.Add("@Viewer", SqlDbType.VarChar, 50).Value = System.DBNull.Value
                End If
                ' Active is sent as a Bit, so the Boolean is stored as 1 or 0.
                command.Parameters.Add("@Active", SqlDbType.Bit).Value = document.Active

                If document.ModifiedBy.Trim().Length > 0 Then
                    command.Parameters.Add("@ModifiedBy", SqlDbType.VarChar, 50).Value = document.ModifiedBy
                Else
                    command.Parameters.Add("@ModifiedBy", SqlDbType.VarChar, 50).Value = System.DBNull.Value
                End If

                ' Now() is the clock of the machine running this code, not the database server, so
                ' ModifiedDate follows that machine's local time.
                command.Parameters.Add("@ModifiedDate", SqlDbType.DateTime).Value = Now()

                connection.Open()

                Me.ExecuteNonQuery(command)

                ' The new ReportID is read on the same session as the insert so that @@IDENTITY
                ' refers to this row.
                Return CType(New SqlCommand("Select @@IDENTITY", connection).ExecuteScalar(), Integer)
            End Using

        End Function

        ''' <summary>
        ''' Overwrites every editable column of the report identified by document.ID, with the same
        ''' blank-to-NULL rules and the same non-Nothing requirement as InsertDocument, and stamps a
        ''' fresh ModifiedDate. It returns the affected-row count, which is 0 when the ID is
        ''' unknown.
        ''' </summary>
        Public Overrides Function UpdateDocument(ByVal document As DocumentDetails) As Integer

            Const sql As String = "UPDATE Reports Set FolderID = @FolderID, FileName = @FileName, Title = @Title, Description = @Description, ReportType = @ReportType, Author = @Author, AuthorContact = @AuthorContact, Viewer = @Viewer, Active = @Active, ModifiedBy = @ModifiedBy, ModifiedDate = @ModifiedDate WHERE ReportID = @ReportID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@FolderID", SqlDbType.Int).Value = document.FolderID
                command.Parameters.Add("@FileName", SqlDbType.VarChar, 255).Value = document.FileName
                command.Parameters.Add("@Title", SqlDbType.VarChar, 255).Value = document.Title

                If document.Description.Trim().Length > 0 Then
                    command.Parameters.Add("@Description", SqlDbType.VarChar).Value = document.Description
                Else
                    command.Parameters.Add("@Description", SqlDbType.VarChar).Value = System.DBNull.Value
                End If

                command.Parameters.Add("@ReportType", SqlDbType.VarChar, 50).Value = document.ReportType

                If document.Author.Trim().Length > 0 Then
                    command.Parameters.Add("@Author", SqlDbType.VarChar, 255).Value = document.Author
                Else
                    command.Parameters.Add("@Author", SqlDbType.VarChar, 255).Value = System.DBNull.Value
                End If

                If document.AuthorContact.Trim().Length > 0 Then
                    command.Parameters.Add("@AuthorContact", SqlDbType.VarChar, 255).Value = document.AuthorContact
                Else
                    command.Parameters.Add("@AuthorContact", SqlDbType.VarChar, 255).Value = System.DBNull.Value
                End If

                If document.Viewer.Trim().Length > 0 Then
                    command.Parameters.Add("@Viewer", SqlDbType.VarChar, 50).Value = document.Viewer
                Else
                    command.Parameters.Add("@Viewer", SqlDbType.VarChar, 50).Value = System.DBNull.Value
                End If

                command.Parameters.Add("@Active", SqlDbType.Bit).Value = document.Active

                If document.ModifiedBy.Trim().Length > 0 Then
                    command.Parameters.Add("@ModifiedBy", SqlDbType.VarChar, 50).Value = document.ModifiedBy
                Else
                    command.Parameters.Add("@ModifiedBy", SqlDbType.VarChar, 50).Value = System.DBNull.Value
                End If

                command.Parameters.Add("@ModifiedDate", SqlDbType.DateTime).Value = Now()
                ' ReportID is added last. SqlClient binds named parameters by name, so their order
                ' does not have to follow the statement.
                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = document.ID

                connection.Open()

                Return ExecuteNonQuery(command)
            End Using

        End Function

        ''' <summary>
        ''' Changes only FolderID; ModifiedBy and ModifiedDate stay as they were. It returns 1 when
        ''' the report moved and 0 when the ID is unknown.
        ''' </summary>
        Public Overrides Function UpdateDocumentFolderForMove(ByVal newFolderID As Integer, ByVal documentID As Integer) As Integer

            Const sql As String = "UPDATE Reports Set FolderID = @FolderID WHERE ReportID = @ReportID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@FolderID", SqlDbType.Int).Value = newFolderID
                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = documentID

                connection.Open()

                Return ExecuteNonQuery(command)

            End Using

        End Function

        ''' <summary>
        ''' Deletes only the Reports row. ReportOptions and ReportDatabaseConnection rows for the
        ''' same ID are handled by their own delete methods keyed by ReportID.
        ''' </summary>
        Public Overrides Function DeleteDocumentByID(ByVal documentID As Integer) As Boolean

            Const sql As String = "DELETE FROM Reports WHERE ReportID = @ReportID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = documentID

                connection.Open()

                Dim cmdresult As Integer = ExecuteNonQuery(command)

                Return (cmdresult = 1)
            End Using

        End Function

#End Region

#Region "Report Viewer Options"

        ''' <summary>
        ''' Returns every ReportViewerOptions row, whatever its UserID, in no defined order.
        ''' </summary>
        Public Overrides Function GetReportViewerOptions() As List(Of ReportViewerOptionsDetails)

            Const sql As String = "Select * FROM ReportViewerOptions"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                connection.Open()

                Dim dr As IDataReader = Me.ExecuteReader(command)

                Return GetReportViewerOptionsCollectionFromReader(dr)

            End Using

        End Function

        ''' <summary>
        ''' Reads PrintMode from the rows whose UserID is -1. The loop keeps the last row read, so
        ''' if several such rows exist the result depends on the order in which SQL Server returns
        ''' them. With no row the result is "", and a NULL PrintMode also gives "".
        ''' </summary>
        Public Overrides Function GetReportViewerGlobalPrintMode() As String

            Const sql As String = "Select PrintMode FROM ReportViewerOptions WHERE UserID = -1"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                connection.Open()

                Dim dr As IDataReader = Me.ExecuteReader(command)

                Dim printmode As String = ""

                While dr.Read()

                    printmode = dr("PrintMode").ToString()

                End While

                Return printmode

            End Using

        End Function

        ''' <summary>
        ''' Writes PrintMode to every row whose UserID is -1 and returns True only when there is
        ''' exactly one. If that row is absent nothing is inserted, so
        ''' GetReportViewerGlobalPrintMode keeps returning "".
        ''' </summary>
        Public Overrides Function UpdateReportViewerOption(ByVal printMode As String) As Boolean

            Const sql As String = "UPDATE ReportViewerOptions Set PrintMode = @PrintMode WHERE UserID = -1"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@PrintMode", SqlDbType.VarChar, 50).Value = printMode

                connection.Open()

                Dim cmdresult As Integer = ExecuteNonQuery(command)

                Return (cmdresult = 1)
            End Using

        End Function

#End Region

#Region "Security Roles"

        ''' <summary>
        ''' Returns all roles sorted by the Role column, as built by
        ''' GetSecurityRoleCollectionFromReader.
        ''' </summary>
        Public Overrides Function GetSecurityRoles() As List(Of SecurityRoleDetails)

            Const sql As String = "Select * FROM Roles ORDER BY Role "

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                connection.Open()

                Dim dr As IDataReader = Me.ExecuteReader(command)

                Return GetSecurityRoleCollectionFromReader(dr)

            End Using

        End Function

        ''' <summary>
        ''' Looks up one role by RoleID and returns Nothing when the ID is unknown.
        ''' </summary>
        Public Overrides Function GetSecurityRoleByID(ByVal roleID As Integer) As SecurityRoleDetails

            Const sql As String = "Select * FROM Roles WHERE RoleID = @RoleID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID

                connection.Open()

                Dim dr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If dr.Read() Then
                    Return GetSecurityRoleFromReader(dr)
                End If

                Return Nothing
            End Using

        End Function

#End Region

    End Class

End Namespace
