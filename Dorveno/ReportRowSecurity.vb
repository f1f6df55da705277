' Builds a Crystal Reports record selection formula that limits a report's rows by the
' row-security rules of a set of roles. A constructor records the report's tables, folder, current
' selection formula and role IDs; the user-based one collects the IDs of the user's assigned
' roles. GetRowSecurity has MatchCriteria load the rules for those roles and pass every field of
' every table to BuildRecordSelection. BuildRecordSelection appends one clause per matching rule
' to a shared string, quoting values through CheckForQuotes. The clauses are joined with AND and
' then combined with the existing formula.
Imports CrystalDecisions.CrystalReports.Engine
Imports FenreNix
Imports System.Text

Public Class ReportRowSecurity

    Inherits Dorveno.RSComponentBase
    ''' <summary>
    ''' Final formula that GetRowSecurity returns: the existing formula alone, the row-security
    ''' clauses alone, or both combined.
    ''' </summary>
    Private m_RowSecuritySelectionFormula As New StringBuilder

    ''' <summary>
    ''' Holds only the row-security clauses, joined with AND, filled in by BuildRecordSelection
    ''' across every table and column.
    ''' </summary>
    Private m_RowSecurityOnlySelection As String = "" 'I know..just too sleepy at the moment to come up with a clever name!
    Private m_RowSecurityCollection As New List(Of FenreNix.RowSecurity)
    ''' <summary>
    ''' Number of rules matched so far; when above zero, the next clause starts with AND, and
    ''' GetRowSecurity adds the clauses to the result.
    ''' </summary>
    Private m_MatchCount As Integer
    Private _UserLogin As String = ""
    Private _UserID As Integer

#Region "Public Properties"

    Public Property DatabaseTables As Tables
    Public Property Folder As String
    Public Property Role As String
    Public Property ExistingSelectionFormula As String

    Public Property UserLogin As String
        Get
            Return _UserLogin
        End Get
        Set(ByVal value As String)
            _UserLogin = value
        End Set
    End Property


#End Region

#Region "Constructors"
    Sub New()
    End Sub

    ''' <summary>
    ''' Role is stored as given and later passed unchanged to the lookup of rules by role IDs.
    ''' </summary>
    Sub New(ByVal ReportTables As CrystalDecisions.CrystalReports.Engine.Tables, ByVal Folder As String, ByVal Role As String, _
            ByVal RecordSelectionFormula As String)
        Me.DatabaseTables = ReportTables
        Me.Folder = Folder
        Me.Role = Role
        Me.ExistingSelectionFormula = RecordSelectionFormula
    End Sub

    Sub New(ByVal ReportTables As CrystalDecisions.CrystalReports.Engine.Tables, ByVal Folder As String, ByVal UserID As Integer, _
            ByVal RecordSelectionFormula As String, ByVal UserLogin As String)
        Me.DatabaseTables = ReportTables
        Me.Folder = Folder
        Me.ExistingSelectionFormula = RecordSelectionFormula
        Me.UserLogin = UserLogin

        _UserID = UserID

        Dim SecurityRoles As New List(Of SecurityRole)

        'Get user's role
        SecurityRoles = SecurityRole.GetAssignedRoles(UserID)

        ' Joins the IDs of the assigned roles with commas, so roles 3 and 7 give "3,7"; with no
        ' roles, Role stays empty and GetRowSecurity adds no row security.
        Me.Role = ""
        For Each AssignedRole As SecurityRole In SecurityRoles
            If Me.Role.Trim.Length = 0 Then
                Me.Role = AssignedRole.ID.ToString
            Else
                Me.Role = String.Format("{0},{1}", Me.Role, AssignedRole.ID)
            End If
        Next

        If Me.Role.EndsWith(",") Then
            Me.Role.Remove(Me.Role.Length - 1, 1)
        End If

    End Sub

#End Region


#Region "Private subs"

    Private Sub MatchCriteria()
        Dim Table As CrystalDecisions.CrystalReports.Engine.Table
        Dim Column As DatabaseFieldDefinition

        ' Role is passed as one string, for example "3,7", so the rules of all listed roles are
        ' loaded together.
        m_RowSecurityCollection = FenreNix.RowSecurity.GetRowSecurityByRoleIDs(Me.Role)

        ' Every rule is checked against each field of each table, so a rule whose table is ALL can
        ' add clauses for several tables.
        For Each Table In Me.DatabaseTables
            For Each Column In Table.Fields
                BuildRecordSelection(Table.Name, Column.Name, Column)
            Next
        Next

    End Sub

    ''' <summary>
    ''' ReportColumn, the bare column name, is used only to match rules; the clauses still write
    ''' Table and TableColumn as they were received.
    ''' </summary>
    Private Sub BuildRecordSelection(ByVal Table As String, ByVal TableColumn As String, ByVal ColumnDefinition As DatabaseFieldDefinition)
        Dim ReportColumn As String
        Dim DotPosition As Integer = TableColumn.IndexOf(".")

        ReportColumn = ""

        'Remove the table name from the column name if necessary
        If DotPosition >= 0 Then
            If TableColumn.EndsWith(".") Then
                If TableColumn.Length > 1 Then
                    ReportColumn = TableColumn.Remove(TableColumn.Length - 1, 1)
                ElseIf TableColumn.Length = 1 Then
                    ReportColumn = TableColumn
                End If
            Else
                If DotPosition < TableColumn.Length Then
                    ReportColumn = TableColumn.Substring(DotPosition + 1)
                End If
            End If
        Else
            ReportColumn = TableColumn
        End If

        ' A trailing brace is dropped, so "Region}" is compared as "Region".
        If ReportColumn.EndsWith("}") Then
            If ReportColumn.Length > 1 Then
                ReportColumn = ReportColumn.Remove(ReportColumn.Length - 1, 1)
            End If
        End If

        Dim RowSecurity As FenreNix.RowSecurity
        Dim MatchFolder As Boolean = False
        Dim MatchTable As Boolean = False
        Dim MatchColumn As Boolean = False

        ' A rule matches when its folder equals this report's folder or is ALL, its table equals
        ' this table or is ALL, and its column equals ReportColumn, all ignoring case; a column of
        ' ALL is not treated specially.
        For Each RowSecurity In m_RowSecurityCollection
            If RowSecurity.Folder.ToUpper = Me.Folder.ToUpper Then

                MatchFolder = True

            ElseIf RowSecurity.Folder.ToUpper = "ALL" Then

                MatchFolder = True

            Else

                MatchFolder = False

            End If

            If RowSecurity.Table.ToUpper = Table.ToUpper Then

                MatchTable = True

            ElseIf RowSecurity.Table.ToUpper = "ALL" Then

                MatchTable = True

            Else

                MatchTable = False

            End If

            If RowSecurity.Column.ToUpper = ReportColumn.ToUpper Then

                MatchColumn = True

            Else

                MatchColumn = False

            End If

            If MatchFolder And MatchTable And MatchColumn Then

                ' m_MatchCount counts across all tables and columns, so every clause after the
                ' first is joined with AND.
                If m_MatchCount > 0 Then
                    m_RowSecurityOnlySelection &= " AND "
                End If

                Dim ColumnValue As String = RowSecurity.Value

                ' "@USERID" picks the login, and "@USERID2" to "@USERID5" pick the user's
                ' alternate IDs. Any other token starting with "@USERID" becomes an empty value.
                ' Apostrophes in the value are doubled, as a Crystal string literal needs, so
                ' O'Brien is written 'O''Brien'. A value that starts with a quote is already quoted
                ' (a quoted value or list) and is kept as it is.
                If ColumnValue.ToUpper.StartsWith("@USERID") Then
                    Dim Login As New User

                    Login = User.GetUserByID(_UserID)

                    Dim LoginID As String = ""

                    Select Case ColumnValue.ToUpper
                        Case "@USERID2"
                            LoginID = Login.UserID2
                        Case "@USERID3"
                            LoginID = Login.UserID3
                        Case "@USERID4"
                            LoginID = Login.UserID4
                        Case "@USERID5"
                            LoginID = Login.UserID5
                        Case "@USERID"
                            LoginID = Login.UserLogin
                    End Select

                    ColumnValue = If(LoginID.StartsWith("'"), LoginID, LoginID.Replace("'", "''"))
                End If

                ' IN is written as a parenthesised OR of equality tests rather than as a Crystal
                ' list.
                If RowSecurity.RowOperator = "IN" Then
                    Dim InValue As String = ""
                    Dim Counter As Integer = 0

                    m_RowSecurityOnlySelection &= "("

                    'First check for a single value.

                    If ColumnValue.StartsWith("'") Then
                        'Do it the old way
                        Dim StartPosition As Integer
                        Dim EndPosition As Integer

                        ' Takes one quoted value per pass: "'A','B'" on a string field first adds
                        ' {T.C} = 'A' and cuts the text to ",'B'", then adds OR {T.C} = 'B' and
                        ' ends.
                        While ColumnValue.Length > 0
                            StartPosition = ColumnValue.IndexOf("'", 0)
                            EndPosition = ColumnValue.IndexOf("'", StartPosition + 1)

                            ' With no closing quote nothing is added, and the loop then stops
                            ' because ColumnValue is cleared below.
                            If EndPosition > 0 Then
                                InValue = ColumnValue.Substring(StartPosition + 1, EndPosition - 1 - StartPosition)

                                If Counter > 0 Then
                                    m_RowSecurityOnlySelection &= " OR "
                                End If

                                m_RowSecurityOnlySelection &= "{" & Table & "." & TableColumn & "} = " & CheckForQuotes(InValue.Trim, ColumnDefinition)
                            Else
                                InValue = ""
                            End If

                            Counter += 1

                            'Remove the value from the variable
                            If EndPosition > 0 AndAlso ColumnValue.Length > EndPosition + 1 Then
                                If StartPosition >= 0 Then
                                    ColumnValue = ColumnValue.Remove(0, EndPosition + 1)
                                End If
                            Else
                                ColumnValue = ""
                            End If

                        End While
                    Else
                        Dim Values() As String
                        Dim TempString As String

                        'Do it the new way
                        Values = ColumnValue.Split(System.Convert.ToChar(","))

                        Dim index As Integer = 1
                        For Each TempString In Values
                            TempString = TempString.Trim()

                            m_RowSecurityOnlySelection &= "{" & Table & "." & TableColumn & "} = " & CheckForQuotes(TempString, ColumnDefinition)

                            If index < Values.Length Then
                                m_RowSecurityOnlySelection &= " OR "
                            End If

                            index += 1
                        Next
                    End If

                    m_RowSecurityOnlySelection &= " )"
                Else

                    ' Any other operator is inserted as stored; for example "=" with "East" on a
                    ' string field gives {Orders.Region} = 'East'.
                    m_RowSecurityOnlySelection &= "{" & Table & "." & TableColumn & "} " & RowSecurity.RowOperator & " " & CheckForQuotes(ColumnValue, ColumnDefinition)

                End If

                m_MatchCount += 1

            End If
        Next
    End Sub

    ''' <summary>
    ''' Only string fields are changed: a missing opening and a missing closing quote are each added
    ''' on their own, and single or double quotes both count, so "East" and "'East" both become
    ''' "'East'"; values of other types are returned unchanged.
    ''' </summary>
    Private Shared Function CheckForQuotes(ByVal ColumnValue As String, ByVal ColumnDefinition As CrystalDecisions.CrystalReports.Engine.FieldDefinition) As String
        Dim ReturnValue As String = ColumnValue

        Select Case ColumnDefinition.ValueType
            Case CrystalDecisions.Shared.FieldValueType.StringField
                If Not ColumnValue.StartsWith("'") And Not ColumnValue.StartsWith("""") Then
                    ReturnValue = "'" & ReturnValue
                End If

                If Not ColumnValue.EndsWith("'") And Not ColumnValue.EndsWith("""") Then
                    ReturnValue &= "'"
                End If
        End Select

        Return ReturnValue
    End Function

#End Region

#Region "Public Function"

    ''' <summary>
    ''' Role and ExistingSelectionFormula must not be Nothing, and DatabaseTables and Folder are
    ''' needed when Role is not empty; fields are never reset, so a second call on the same instance
    ''' appends to the earlier result.
    ''' </summary>
    Public Function GetRowSecurity() As String

        If Me.Role.Trim.Length > 0 Then
            MatchCriteria()
        Else
            ' An empty Role skips the rule lookup, so only the existing formula is returned.
            m_MatchCount = 0
        End If

        If m_MatchCount > 0 Then

            If TraceLog Then
                Dim DebugLog As New EVSATOLog
                DebugLog.WriteComment("Row security exists for this report")
                DebugLog.Close()
            End If

            ' For example, an existing "x > 5" and a clause {T.C} = 'E' combine as "(x > 5) and
            ' {T.C} = 'E'".
            If Me.ExistingSelectionFormula.Length > 0 Then
                m_RowSecuritySelectionFormula.Append("(")
                m_RowSecuritySelectionFormula.Append(Me.ExistingSelectionFormula)
                m_RowSecuritySelectionFormula.Append(") and ")
                m_RowSecuritySelectionFormula.Append(m_RowSecurityOnlySelection)
            Else
                m_RowSecuritySelectionFormula.Append(m_RowSecurityOnlySelection)
            End If
        Else

            m_RowSecuritySelectionFormula.Append(Me.ExistingSelectionFormula)

        End If

        ' When TraceLog is set, the existing formula, the row-security clauses and the combined
        ' formula are all written through EVSATOLog.
        If TraceLog Then
            Dim TraceLogger As New EVSATOLog

            TraceLogger.WriteEntry("ReportRowSecurity.GetRowSecurity()", "ExistingSelectionCriteria", Me.ExistingSelectionFormula)
            TraceLogger.WriteEntry("ReportRowSecurity.GetRowSecurity()", "RowSecuritySelectionCriteria", Me.m_RowSecurityOnlySelection)
            TraceLogger.WriteEntry("ReportRowSecurity.GetRowSecurity()", "CombinedSelectionCriteria", Me.m_RowSecuritySelectionFormula.ToString)

            TraceLogger.Close()
        End If

        Return m_RowSecuritySelectionFormula.ToString
    End Function

#End Region

End Class
