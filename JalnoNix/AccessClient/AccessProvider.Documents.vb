' Stores and reads report data in an Access database over OLE DB. It covers the report constants,
' the links between reports and database connections, per-report options, the report records
' themselves and the viewer option list. Every method works the same way. It opens its own
' connection from ConnectionString inside a Using block and builds a parameterised text command.
' It then runs the command through the inherited ExecuteReader or ExecuteNonQuery helpers. Reader
' results are turned into detail objects by the GetXFromReader helpers before the block disposes
' the connection. Insert methods read the new autonumber with SELECT @@IDENTITY on the same
' still-open connection.
Imports System.Data.OleDb

Namespace AccessClient

Partial Public Class AccessProvider
    Inherits RSProvider

#Region "ReportConstants Functions and Sub"

    ''' <summary>
    ''' The UPDATE has no WHERE clause, so every row in ReportConstants gets these seven values. The
    ''' method returns True only when ExecuteNonQuery returns 1, which means exactly one row was
    ''' affected. An empty table gives False. A two-row table also gives False, after both rows have
    ''' been overwritten.
    ''' </summary>
    Public Overrides Function UpdateReportConstant(ByVal reportConstant As ReportConstantDetails) As Boolean
        Dim strSQL As String = "UPDATE ReportConstants SET UseRowSecurity = @UseRowSecurity, CompanyName = @CompanyName, HelpLine = @HelpLine, ProductKey = @ProductKey, UseReportSecurity = @UseReportSecurity, FooterText = @FooterText, DefaultStyleSheet = @DefaultStyleSheet "

        Using cnDB As New OleDbConnection(ConnectionString)
            ' With a text command, OLE DB fills the @ placeholders in the order the parameters are
            ' added, not by matching their names. Each Add sequence in this file must therefore
            ' follow the order in which its placeholders appear in the SQL. Here that is the order
            ' of the SET list.
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@UseRowSecurity", OleDbType.Boolean).Value = reportConstant.UseRowSecurity
            cmDB.Parameters.Add("@CompanyName", OleDbType.VarChar, 50).Value = reportConstant.CompanyName
            cmDB.Parameters.Add("@HelpLine", OleDbType.VarChar, 255).Value = reportConstant.HelpLine
            cmDB.Parameters.Add("@ProductKey", OleDbType.VarChar, 50).Value = reportConstant.ProductKey
            cmDB.Parameters.Add("@UseReportSecurity", OleDbType.Boolean).Value = reportConstant.UseReportSecurity
            cmDB.Parameters.Add("@FooterText", OleDbType.VarChar, 255).Value = reportConstant.FooterText
            cmDB.Parameters.Add("@DefaultStyleSheet", OleDbType.VarChar, 255).Value = reportConstant.DefaultStyleSheet
            ' Open Connection
            cnDB.Open()

            ' Execute Query
            UpdateReportConstant = ExecuteNonQuery(cmDB) = 1
        End Using
    End Function

#End Region

#Region "ReportDatabaseConnection table Functions and Subs"

    ''' <summary>
    ''' Returns every report link that uses the given connection, with each row extended by the
    ''' report's Title from the join. Link rows whose ReportID has no matching Reports row are
    ''' dropped by the INNER JOIN and never appear in the list.
    ''' </summary>
    Public Overrides Function GetReportDatabaseConnectionByConnectionID(ByVal connectionID As Integer) As List(Of ReportDatabaseConnectionDetails)
        Dim strSQL As String = "SELECT ReportDatabaseConnection.*, Reports.Title FROM ReportDatabaseConnection INNER JOIN Reports ON ReportDatabaseConnection.ReportID = Reports.ReportID WHERE ReportDatabaseConnection.ConnectionID = @ConnectionID"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ConnectionID", OleDbType.Integer).Value = connectionID

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            Dim drTemp As IDataReader = ExecuteReader(cmDB)
            ' The reader is turned into a list here, while cnDB is still open. End Using then
            ' closes the connection, so handing the reader itself back to the caller would leave
            ' it unreadable.
            Return GetReportDatabaseConnectionCollectionFromReader(drTemp)
        End Using
    End Function

    ''' <summary>
    ''' Finds the one link for a report slot, identified by the ReportID and ConnectionIndex pair,
    ''' and returns Nothing when no row matches. Because of the INNER JOIN to Reports, a link row
    ''' whose report row is missing also gives Nothing.
    ''' </summary>
    Public Overrides Function GetReportDatabaseConnectionByReportID(ByVal reportID As Integer, ByVal connectionIndex As Integer) As ReportDatabaseConnectionDetails
        Dim strSQL As String = "SELECT ReportDatabaseConnection.*, Reports.Title FROM ReportDatabaseConnection INNER JOIN Reports ON ReportDatabaseConnection.ReportID = Reports.ReportID WHERE ReportDatabaseConnection.ReportID = @ReportID And ConnectionIndex = @ConnectionIndex"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportID
            cmDB.Parameters.Add("@ConnectionIndex", OleDbType.Integer).Value = connectionIndex

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            Dim drTemp As IDataReader = ExecuteReader(cmDB, CommandBehavior.SingleRow)
            ' SingleRow together with a single Read means only the first matching row is mapped.
            ' Any further rows with the same ReportID and ConnectionIndex are ignored.
            If drTemp.Read Then
                Return GetReportDatabaseConnectionFromReader(drTemp)
            Else
                Return Nothing
            End If
        End Using
    End Function

    ''' <summary>
    ''' Tests for a link row without joining Reports. It can therefore return True for a slot where
    ''' GetReportDatabaseConnectionByReportID returns Nothing, namely when the link row exists but
    ''' its report row does not.
    ''' </summary>
    Public Overrides Function DoesReportDatabaseConnectionExist(ByVal reportID As Integer, ByVal connectionIndex As Integer) As Boolean
        Dim strSQL As String = "SELECT * FROM ReportDatabaseConnection WHERE ReportID = @ReportID And ConnectionIndex = @ConnectionIndex"

        ' The result starts as False and becomes True only if the reader yields a row. A slot with
        ' no row therefore reports False without any other branch.
        DoesReportDatabaseConnectionExist = False
        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportID
            cmDB.Parameters.Add("@ConnectionIndex", OleDbType.Integer).Value = connectionIndex

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            Dim drTemp As IDataReader = ExecuteReader(cmDB, CommandBehavior.SingleRow)
            If drTemp.Read Then
                DoesReportDatabaseConnectionExist = True
            End If
        End Using
    End Function


    ''' <summary>
    ''' Adds one link row and returns the autonumber key the database assigned to it. The three
    ''' parameters are added in the same order as the VALUES list.
    ''' </summary>
    Public Overrides Function InsertReportDatabaseConnection(ByVal reportDatabaseConnection As ReportDatabaseConnectionDetails) As Integer
        'SQL statement to run
        Dim strSQL As String = "INSERT INTO ReportDatabaseConnection(ReportID, ConnectionID, ConnectionIndex) VALUES (@ReportID, @ConnectionID, @ConnectionIndex)"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportDatabaseConnection.ReportID
            cmDB.Parameters.Add("@ConnectionID", OleDbType.Integer).Value = reportDatabaseConnection.ConnectionID
            cmDB.Parameters.Add("@ConnectionIndex", OleDbType.Integer).Value = reportDatabaseConnection.ConnectionIndex

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            ExecuteNonQuery(cmDB)

            ' @@IDENTITY gives the last autonumber produced on this connection. It must run on
            ' cnDB after the insert and before End Using; a fresh connection would not return the
            ' key just created.
            Dim command As OleDbCommand = New OleDbCommand("SELECT @@IDENTITY", cnDB)
            InsertReportDatabaseConnection = CType(command.ExecuteScalar(), Integer)
        End Using
    End Function

    ''' <summary>
    ''' Only ConnectionID is rewritten; the slot is found by ReportID and ConnectionIndex.
    ''' ConnectionID is added first because its SET placeholder comes before the two WHERE
    ''' placeholders. The method returns True only when exactly one slot matched.
    ''' </summary>
    Public Overrides Function UpdateReportDatabaseConnectionByReportID(ByVal reportDatabaseConnection As ReportDatabaseConnectionDetails) As Boolean
        Dim strSQL As String = "UPDATE ReportDatabaseConnection SET ConnectionID = @ConnectionID WHERE ReportID = @ReportID And ConnectionIndex = @ConnectionIndex"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ConnectionID", OleDbType.Integer).Value = reportDatabaseConnection.ConnectionID
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportDatabaseConnection.ReportID
            cmDB.Parameters.Add("@ConnectionIndex", OleDbType.Integer).Value = reportDatabaseConnection.ConnectionIndex

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            UpdateReportDatabaseConnectionByReportID = ExecuteNonQuery(cmDB) = 1
        End Using
    End Function

    ''' <summary>
    ''' Removes every link belonging to the report, but returns True only when exactly one row was
    ''' deleted. For example, a report with links at ConnectionIndex 0 and 1 loses both rows and the
    ''' method returns False. A report with no links also returns False.
    ''' </summary>
    Public Overrides Function DeleteReportDatabaseConnectionByReportID(ByVal reportID As Integer) As Boolean
        Dim strSQL As String = "DELETE FROM ReportDatabaseConnection WHERE ReportID = @ReportID"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportID

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            DeleteReportDatabaseConnectionByReportID = ExecuteNonQuery(cmDB) = 1
        End Using
    End Function

    ''' <summary>
    ''' Removes every link that points at the connection, across all reports. As in the delete
    ''' above, the result is True only when that was exactly one row. Two reports using the
    ''' connection are both unlinked, yet the method returns False.
    ''' </summary>
    Public Overrides Function DeleteReportDatabaseConnectionByConnectionID(ByVal connectionID As Integer) As Boolean
        Dim strSQL As String = "DELETE FROM ReportDatabaseConnection WHERE ConnectionID = @ConnectionID"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ConnectionID", OleDbType.Integer).Value = connectionID

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            DeleteReportDatabaseConnectionByConnectionID = ExecuteNonQuery(cmDB) = 1
        End Using
    End Function

#End Region

#Region "ReportOptions table Functions and Subs"

    ''' <summary>
    ''' Returns all option rows stored for one report. The list is built by
    ''' GetDocumentOptionCollectionFromReader while the connection is still open.
    ''' </summary>
    Public Overrides Function GetReportOptionsByReportID(ByVal reportID As Integer) As List(Of DocumentOptionDetails)
        Dim strSQL As String = "SELECT * FROM ReportOptions WHERE ReportID = @ReportID"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportID

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            Dim drTemp As IDataReader = ExecuteReader(cmDB)
            Return GetDocumentOptionCollectionFromReader(drTemp)
        End Using
    End Function

    ''' <summary>
    ''' Looks up one option by its key column ReportOptionsID and returns Nothing when no row has
    ''' that key. The parameter name differs from the column name, which is harmless because binding
    ''' is by position.
    ''' </summary>
    Public Overrides Function GetReportOptionByID(ByVal reportOptionID As Integer) As DocumentOptionDetails
        Dim strSQL As String = "SELECT * FROM ReportOptions WHERE ReportOptionsID = @ReportOptionID"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportOptionID", OleDbType.Integer).Value = reportOptionID

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            Dim drTemp As IDataReader = ExecuteReader(cmDB, CommandBehavior.SingleRow)
            If drTemp.Read Then
                Return GetDocumentOptionFromReader(drTemp)
            Else
                Return Nothing
            End If
        End Using
    End Function

    ''' <summary>
    ''' Returns the OptionValue of the first row matching the report and the option description as
    ''' text.
    ''' </summary>
    Public Overrides Function GetReportOptionValueByReportIDAndDescription(ByVal reportID As Integer, ByVal optionDescription As String) As String
        Dim strSQL As String = "SELECT OptionValue FROM ReportOptions WHERE ReportID = @ReportID And OptionDescription = @OptionDescription"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportID
            cmDB.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = optionDescription

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            Dim drTemp As IDataReader = ExecuteReader(cmDB, CommandBehavior.SingleRow)
            ' Reading a NULL OptionValue gives DBNull, and DBNull.ToString returns String.Empty. A
            ' missing option and an option stored with a NULL value therefore both come back as
            ' String.Empty, and callers cannot tell the two apart.
            If drTemp.Read Then
                Return drTemp("OptionValue").ToString
            Else
                Return String.Empty
            End If
        End Using
    End Function

    ''' <summary>
    ''' Acts as insert-or-update keyed on the pair (ReportID, OptionDescription). The meaning of the
    ''' return value depends on the branch taken. When no row exists, a new row is inserted and its
    ''' new autonumber key is returned. When a row exists, only its OptionValue is replaced and the
    ''' affected-row count is returned. For example, an existing option with key 42 makes the method
    ''' return 1, not 42.
    ''' </summary>
    Public Overrides Function InsertReportOption(ByVal reportOption As DocumentOptionDetails) As Integer
        ' This first query only looks for an existing row. Its connection is closed before the
        ' insert or update below opens a second one.
        Dim strSQL As String = "SELECT * FROM ReportOptions WHERE ReportID = @ReportID And OptionDescription = @OptionDescription"
        Dim recordCount As Integer = 0
        Dim reportOptionsID As Integer = 0

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportOption.ReportID
            cmDB.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = reportOption.OptionDescription

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            Dim drTemp As IDataReader = ExecuteReader(cmDB, CommandBehavior.SingleRow)
            ' Only the first matching row is read, so recordCount ends as 0 or 1. The key saved
            ' here is what the update branch later uses to target that row.
            If drTemp.Read Then
                recordCount += 1
                reportOptionsID = CType(drTemp("ReportOptionsID"), Integer)
            End If
        End Using

        ' A count of 0 means no row was found for this report and description, so a new row is
        ' created. Otherwise the row found above is updated in place.
        If recordCount = 0 Then
            'SQL statement to run
            Dim strSQL2 As String = "INSERT INTO ReportOptions(ReportID, OptionDescription, OptionValue) VALUES (@ReportID, @OptionDescription, @OptionValue)"

            Using cnDB As New OleDbConnection(ConnectionString)
                Dim cmDB As New OleDbCommand(strSQL2, cnDB)
                cmDB.CommandType = CommandType.Text

                ' Add Parameters to Command
                cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportOption.ReportID
                cmDB.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = reportOption.OptionDescription
                cmDB.Parameters.Add("@OptionValue", OleDbType.VarChar, 255).Value = reportOption.OptionValue

                ' Open Connection
                cnDB.Open()

                ' Execute Query
                ExecuteNonQuery(cmDB)

                ' The new key is read on the same open connection as the insert, for the same
                ' @@IDENTITY reason as in InsertReportDatabaseConnection.
                Dim command As OleDbCommand = New OleDbCommand("SELECT @@IDENTITY", cnDB)
                InsertReportOption = CType(command.ExecuteScalar(), Integer)
            End Using
        Else
            ' Updates by the key found in the lookup rather than by report and description. The
            ' method result in this branch is the ExecuteNonQuery value, not an ID.
            Dim strSQL2 As String = "UPDATE ReportOptions SET OptionValue = @OptionValue WHERE ReportOptionsID = @ReportOptionsID"

            Using cnDB As New OleDbConnection(ConnectionString)
                Dim cmDB As New OleDbCommand(strSQL2, cnDB)
                cmDB.CommandType = CommandType.Text

                ' Add Parameters to Command
                cmDB.Parameters.Add("@OptionValue", OleDbType.VarChar, 255).Value = reportOption.OptionValue
                cmDB.Parameters.Add("@ReportOptionsID", OleDbType.Integer).Value = reportOptionsID

                ' Open Connection
                cnDB.Open()

                ' Execute Query
                InsertReportOption = ExecuteNonQuery(cmDB)
            End Using
        End If
    End Function

    ''' <summary>
    ''' Replaces OptionValue for the report and description pair and returns True only when exactly
    ''' one row changed. Unlike InsertReportOption, it never creates a row, so an option that does
    ''' not exist yet gives False.
    ''' </summary>
    Public Overrides Function UpdateReportOption(ByVal reportOption As DocumentOptionDetails) As Boolean
        Dim strSQL As String = "UPDATE ReportOptions SET OptionValue = @OptionValue WHERE ReportID = @ReportID And OptionDescription = @OptionDescription"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@OptionValue", OleDbType.VarChar, 255).Value = reportOption.OptionValue
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportOption.ReportID
            cmDB.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = reportOption.OptionDescription

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            UpdateReportOption = ExecuteNonQuery(cmDB) = 1
        End Using
    End Function

    ''' <summary>
    ''' Deletes one option by key and returns True when exactly one row was removed. A key that does
    ''' not exist gives False.
    ''' </summary>
    Public Overrides Function DeleteReportOptionByID(ByVal reportOptionID As Integer) As Boolean
        Dim strSQL As String = "DELETE FROM ReportOptions WHERE ReportOptionsID = @ReportOptionID"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportOptionID", OleDbType.Integer).Value = reportOptionID

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            DeleteReportOptionByID = ExecuteNonQuery(cmDB) = 1
        End Using
    End Function

    ''' <summary>
    ''' Deletes every option belonging to the report. As with the other bulk deletes, the result is
    ''' True only when exactly one row went. A report with three options loses all three and still
    ''' returns False.
    ''' </summary>
    Public Overrides Function DeleteReportOptionByDocID(ByVal reportID As Integer) As Boolean
        Dim strSQL As String = "DELETE FROM ReportOptions WHERE ReportID = @ReportID"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportID

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            DeleteReportOptionByDocID = ExecuteNonQuery(cmDB) = 1
        End Using
    End Function

    ''' <summary>
    ''' Deletes the option rows matching both the report and the description. If duplicate rows
    ''' share that pair, all of them are removed and the method returns False.
    ''' </summary>
    Public Overrides Function DeleteReportOptionByReportIDAndDescription(ByVal reportID As Integer, ByVal optionDescription As String) As Boolean
        Dim strSQL As String = "DELETE FROM ReportOptions WHERE ReportID = @ReportID And OptionDescription = @OptionDescription"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportID
            cmDB.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = optionDescription

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            DeleteReportOptionByReportIDAndDescription = ExecuteNonQuery(cmDB) = 1
        End Using
    End Function

#End Region

#Region "Reports table Functions and Subs"

    ''' <summary>
    ''' Returns True when a Reports row with this ReportID exists; the Active column plays no part
    ''' in the check.
    ''' </summary>
    Public Overrides Function doesDocumentExist(ByVal reportID As Integer) As Boolean
        Dim strSQL As String = "SELECT ReportID FROM Reports WHERE ReportID = @ReportID"

        doesDocumentExist = False
        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportID

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            Dim drTemp As IDataReader = ExecuteReader(cmDB, CommandBehavior.SingleRow)
            If drTemp.Read Then
                doesDocumentExist = True
            End If
        End Using
    End Function

    ' Check to see if a report has been published
    Public Overrides Function HasReportBeenPublished(ByVal folderID As Integer, ByVal fileName As String) As Boolean
        ' A report counts as published when any Reports row has this exact FolderID and FileName
        ' pair. Both values are passed as parameters in the order of the WHERE clause.
        Dim strSQL As String = "SELECT ReportID FROM Reports WHERE FolderID = @FolderID And FileName = @FileName"

        HasReportBeenPublished = False
        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID
            cmDB.Parameters.Add("@FileName", OleDbType.VarChar, 255).Value = fileName

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            Dim drTemp As IDataReader = ExecuteReader(cmDB, CommandBehavior.SingleRow)
            If drTemp.Read Then
                HasReportBeenPublished = True
            End If
        End Using
    End Function

    ''' <summary>
    ''' Returns the report row mapped by GetDocumentFromReader, or Nothing when no row has that
    ''' ReportID.
    ''' </summary>
    Public Overrides Function GetDocumentByID(ByVal docID As Integer) As DocumentDetails
        Dim strSQL As String = "SELECT * FROM Reports WHERE ReportID = @ReportID"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = docID

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            Dim drTemp As IDataReader = ExecuteReader(cmDB, CommandBehavior.SingleRow)
            If drTemp.Read Then
                Return GetDocumentFromReader(drTemp)
            Else
                Return Nothing
            End If
        End Using
    End Function

    ''' <summary>
    ''' Returns every report in the folder. The query has no Active filter, so inactive reports are
    ''' included.
    ''' </summary>
    Public Overrides Function GetDocumentByFolderID(ByVal folderID As Integer) As List(Of DocumentDetails)
        Dim strSQL As String = "SELECT * FROM Reports WHERE FolderID = @FolderID"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            Dim drTemp As IDataReader = ExecuteReader(cmDB)
            Return GetDocumentCollectionFromReader(drTemp)
        End Using
    End Function

    ''' <summary>
    ''' Grants permission when any role of the user has a FolderSecurity row for the folder that
    ''' holds the report. For example, suppose user 7 is in role 3, FolderSecurity pairs role 3 with
    ''' folder 12, and report 5 lives in folder 12. The join yields a row, so the method returns
    ''' True. If the user had no role tied to folder 12, no row comes back and the result stays
    ''' False. Neither the report's Active flag nor any report-level setting is consulted.
    ''' </summary>
    Public Overrides Function DoesUserHavePermissionsToRunDocument(ByVal reportID As Integer, ByVal userID As Integer) As Boolean
        Dim strSQL As String = "SELECT Reports.ReportID FROM (UserRoles INNER JOIN FolderSecurity ON UserRoles.RoleID = FolderSecurity.RoleID) INNER JOIN Reports ON FolderSecurity.FolderID = Reports.FolderID WHERE (Reports.ReportID = @ReportID ) And (UserRoles.UserID = @UserID)"

        DoesUserHavePermissionsToRunDocument = False
        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportID
            cmDB.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            Dim drTemp As IDataReader = ExecuteReader(cmDB, CommandBehavior.SingleRow)
            If drTemp.Read Then
                DoesUserHavePermissionsToRunDocument = True
            End If
        End Using
    End Function

    ''' <summary>
    ''' Inserts a report row and returns its new autonumber key. FileName, Title and ReportType are
    ''' written as given. The remaining optional text columns become NULL when they are blank.
    ''' </summary>
    Public Overrides Function InsertDocument(ByVal document As DocumentDetails) As Integer
        'SQL statement to run
        Dim strSQL As String = "INSERT INTO Reports (FolderID, FileName, Title, Description, ReportType, Author, AuthorContact, Viewer, Active, ModifiedBy, ModifiedDate) VALUES (@FolderID, @FileName, @Title, @Description, @ReportType, @Author, @AuthorContact, @Viewer, @Active, @ModifiedBy, @ModifiedDate)"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@FolderID", OleDbType.Integer).Value = document.FolderID
            cmDB.Parameters.Add("@FileName", OleDbType.VarChar, 255).Value = document.FileName
            cmDB.Parameters.Add("@Title", OleDbType.VarChar, 255).Value = document.Title

            ' Trim is called on Description, Author, AuthorContact, Viewer and ModifiedBy, so
            ' these properties must not be Nothing; a Nothing value throws before the insert. A
            ' value of only spaces, such as three blanks, trims to length 0 and is stored as NULL.
            ' Any other value is stored untrimmed.
            If document.Description.Trim.Length > 0 Then
                cmDB.Parameters.Add("@Description", OleDbType.VarChar).Value = document.Description
            Else
                cmDB.Parameters.Add("@Description", OleDbType.VarChar).Value = DBNull.Value
            End If

            cmDB.Parameters.Add("@ReportType", OleDbType.VarChar, 50).Value = document.ReportType

            If document.Author.Trim.Length > 0 Then
                cmDB.Parameters.Add("@Author", OleDbType.VarChar, 255).Value = document.Author
            Else
                cmDB.Parameters.Add("@Author", OleDbType.VarChar, 255).Value = DBNull.Value
            End If

            If document.AuthorContact.Trim.Length > 0 Then
                cmDB.Parameters.Add("@AuthorContact", OleDbType.VarChar, 255).Value = document.AuthorContact
            Else
                cmDB.Parameters.Add("@AuthorContact", OleDbType.VarChar, 255).Value = DBNull.Value
            End If

            If document.Viewer.Trim.Length > 0 Then
                cmDB.Parameters.Add("@Viewer", OleDbType.VarChar, 50).Value = document.Viewer
            Else
                cmDB.Parameters.Add("@Viewer", OleDbType.VarChar, 50).Value = DBNull.Value
            End If

            cmDB.Parameters.Add("@Active", OleDbType.Boolean).Value = document.Active

            If document.ModifiedBy.Trim.Length > 0 Then
                cmDB.Parameters.Add("@ModifiedBy", OleDbType.VarChar, 50).Value = document.ModifiedBy
            Else
                cmDB.Parameters.Add("@ModifiedBy", OleDbType.VarChar, 50).Value = DBNull.Value
            End If

            ' ModifiedDate is always the current local time of the running process. Any date
            ' carried on the document object is not used.
            cmDB.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = Now

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            ExecuteNonQuery(cmDB)

            ' The new report key is read on the insert's own open connection, as @@IDENTITY
            ' requires.
            Dim command As OleDbCommand = New OleDbCommand("SELECT @@IDENTITY", cnDB)
            InsertDocument = CType(command.ExecuteScalar(), Integer)
        End Using
    End Function

    ''' <summary>
    ''' Overwrites every column except ReportID from the document object and restamps ModifiedDate
    ''' with Now. Unlike the Boolean update methods, it returns the raw ExecuteNonQuery result,
    ''' which is 0 when no report has document.ID.
    ''' </summary>
    Public Overrides Function UpdateDocument(ByVal document As DocumentDetails) As Integer
        Dim strSQL As String = "UPDATE Reports SET FolderID = @FolderID, FileName = @FileName, Title = @Title, Description = @Description, ReportType = @ReportType, Author = @Author, AuthorContact = @AuthorContact, Viewer = @Viewer, Active = @Active, ModifiedBy = @ModifiedBy, ModifiedDate = @ModifiedDate WHERE ReportID = @ReportID"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@FolderID", OleDbType.Integer).Value = document.FolderID
            cmDB.Parameters.Add("@FileName", OleDbType.VarChar, 255).Value = document.FileName
            cmDB.Parameters.Add("@Title", OleDbType.VarChar, 255).Value = document.Title

            ' The same blank-to-NULL rule as InsertDocument applies here. The same non-Nothing
            ' precondition holds for the optional text properties.
            If document.Description.Trim.Length > 0 Then
                cmDB.Parameters.Add("@Description", OleDbType.VarChar).Value = document.Description
            Else
                cmDB.Parameters.Add("@Description", OleDbType.VarChar).Value = DBNull.Value
            End If

            cmDB.Parameters.Add("@ReportType", OleDbType.VarChar, 50).Value = document.ReportType

            If document.Author.Trim.Length > 0 Then
                cmDB.Parameters.Add("@Author", OleDbType.VarChar, 255).Value = document.Author
            Else
                cmDB.Parameters.Add("@Author", OleDbType.VarChar, 255).Value = DBNull.Value
            End If

            If document.AuthorContact.Trim.Length > 0 Then
                cmDB.Parameters.Add("@AuthorContact", OleDbType.VarChar, 255).Value = document.AuthorContact
            Else
                cmDB.Parameters.Add("@AuthorContact", OleDbType.VarChar, 255).Value = DBNull.Value
            End If

            If document.Viewer.Trim.Length > 0 Then
                cmDB.Parameters.Add("@Viewer", OleDbType.VarChar, 50).Value = document.Viewer
            Else
                cmDB.Parameters.Add("@Viewer", OleDbType.VarChar, 50).Value = DBNull.Value
            End If

            cmDB.Parameters.Add("@Active", OleDbType.Boolean).Value = document.Active

            If document.ModifiedBy.Trim.Length > 0 Then
                cmDB.Parameters.Add("@ModifiedBy", OleDbType.VarChar, 50).Value = document.ModifiedBy
            Else
                cmDB.Parameters.Add("@ModifiedBy", OleDbType.VarChar, 50).Value = DBNull.Value
            End If

            cmDB.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = Now
            ' @ReportID is added last because its placeholder sits in the WHERE clause after the
            ' whole SET list. Moving this line would shift every value into the wrong column.
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = document.ID

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            UpdateDocument = ExecuteNonQuery(cmDB)
        End Using
    End Function

    ''' <summary>
    ''' Changes only FolderID, leaving ModifiedDate and ModifiedBy as they were. It returns the
    ''' ExecuteNonQuery value, which is 0 when no report has documentID.
    ''' </summary>
    Public Overrides Function UpdateDocumentFolderForMove(ByVal newFolderID As Integer, ByVal documentID As Integer) As Integer
        Dim strSQL As String = "UPDATE Reports SET FolderID = @FolderID WHERE ReportID = @ReportID"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@FolderID", OleDbType.Integer).Value = newFolderID
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = documentID

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            UpdateDocumentFolderForMove = ExecuteNonQuery(cmDB)
        End Using
    End Function

    ''' <summary>
    ''' The statement names only the Reports table. The ReportOptions and ReportDatabaseConnection
    ''' rows that share this ReportID have their own delete methods above. The result is True when
    ''' exactly one report row was removed.
    ''' </summary>
    Public Overrides Function DeleteDocumentByID(ByVal documentID As Integer) As Boolean
        Dim strSQL As String = "DELETE FROM Reports WHERE ReportID = @ReportID"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Add Parameters to Command
            cmDB.Parameters.Add("@ReportID", OleDbType.Integer).Value = documentID

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            DeleteDocumentByID = ExecuteNonQuery(cmDB) = 1
        End Using
    End Function

#End Region

#Region "ReportViewerOptions table Functions and Subs"

    ''' <summary>
    ''' Reads the whole ReportViewerOptions table with no parameters. The list is built by
    ''' GetReportViewerOptionsCollectionFromReader before the connection closes.
    ''' </summary>
    Public Overrides Function GetReportViewerOptions() As List(Of ReportViewerOptionsDetails)
        Dim strSQL As String = "SELECT * FROM ReportViewerOptions"

        Using cnDB As New OleDbConnection(ConnectionString)
            Dim cmDB As New OleDbCommand(strSQL, cnDB)
            cmDB.CommandType = CommandType.Text

            ' Open Connection
            cnDB.Open()

            ' Execute Query
            Dim drTemp As IDataReader = ExecuteReader(cmDB)
            Return GetReportViewerOptionsCollectionFromReader(drTemp)
        End Using
    End Function

#End Region

End Class

End Namespace
