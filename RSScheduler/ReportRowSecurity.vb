' Builds a Crystal Reports record selection formula that limits a report to the rows a role or
' user may see. A constructor stores the report's tables, folder and existing formula, and loads
' the row-security rules for one or more role IDs into a RowSecurityCollection. GetRowSecurity
' then walks every field of every table and turns each rule that matches the folder, table and
' column into a filter clause. It joins those clauses with AND onto the existing formula. The
' clauses build up in m_RowSecurityOnlySelection, and m_MatchCount decides where the AND
' separators go.
Option Strict On 
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports FenreNix
Imports System.Text
Public Class ReportRowSecurity
  ''' <summary>
  ''' Accumulates the filter clauses from every matched rule, and stays empty when nothing matched.
  ''' </summary>
  Private m_RowSecurityOnlySelection As String = ""
  Private m_RowSecurityCollection As New RowSecurityCollection
  ''' <summary>
  ''' Counts the rules turned into clauses so far, so that a separating AND is written before every
  ''' clause but the first.
  ''' </summary>
  Private m_MatchCount As Integer
  ''' <summary>
  ''' Only the user constructor sets this, and BuildRecordSelection reads it to fetch the Users row.
  ''' </summary>
  Private _UserID As Integer
  Private _DatabaseTables As Tables
  Private _Folder As String
  Private _Role As String
  Private _ExistingSelectionFormula As String
  Private _RecordsFound As Boolean = False

#Region "Properties"
  Public Property DatabaseTables() As Tables
    Get
      Return _DatabaseTables
    End Get
    Set(ByVal Value As Tables)
      _DatabaseTables = Value
    End Set
  End Property
  Public Property Folder() As String
    Get
      Return _Folder
    End Get
    Set(ByVal Value As String)
      _Folder = Value
    End Set
  End Property
  Public Property Role() As String
    Get
      Return _Role
    End Get
    Set(ByVal Value As String)
      _Role = Value
    End Set
  End Property
  Public Property ExistingSelectionFormula() As String
    Get
      Return _ExistingSelectionFormula
    End Get
    Set(ByVal Value As String)
      _ExistingSelectionFormula = Value
    End Set
  End Property
  Public Property RecordsFound() As Boolean
    Get
      Return _RecordsFound
    End Get
    Set(ByVal Value As Boolean)
      _RecordsFound = Value
    End Set
  End Property
#End Region

  ' Constructors
  Public Sub New(ByVal ReportTables As Tables, _
                 ByVal Folder As String, _
                 ByVal Role As String, _
                 ByVal RecordSelectionFormula As String)
    Me.DatabaseTables = ReportTables
    Me.Folder = Folder
    Me.Role = Role
    Me.ExistingSelectionFormula = RecordSelectionFormula
    ' Role is passed as given, so it must already be a comma-separated list of role IDs, such as 2
    ' or 2,5.
    m_RowSecurityCollection.GetFromDB(Role)

    ' RecordsFound only reports whether any rules exist for these roles, not whether any of them
    ' apply to this report's fields.
    If m_RowSecurityCollection.Count > 0 Then
      Me.RecordsFound = True
    Else
      Me.RecordsFound = False
    End If

  End Sub
  Public Sub New(ByVal ReportTables As Tables, _
                 ByVal Folder As String, _
                 ByVal UserID As Integer, _
                 ByVal RecordSelectionFormula As String)
    Dim Reader As IDataReader
    Dim tRoleID As Integer
    Me.DatabaseTables = ReportTables
    Me.Folder = Folder
    Me.ExistingSelectionFormula = RecordSelectionFormula
    _UserID = UserID
    ' Get a list of roles for this user
    Reader = GeneralSQL.GetDataReader("SELECT Roles.* FROM Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID WHERE UserRoles.UserID = " & CStr(UserID))
    tRoleID = 0

    Me.Role = ""

    ' Builds the role list in reader order, so roles 3 and 7 give Role = 3,7. A user with no roles
    ' leaves Role empty, so GetFromDB runs no query and RecordsFound is False.
    Do While Reader.Read = True
      tRoleID = CType(Reader("RoleID"), Integer)
      If Me.Role.Trim.Length = 0 Then
        Me.Role = tRoleID.ToString
      Else
        Me.Role = String.Format("{0},{1}", Me.Role, tRoleID)
      End If
    Loop
    Reader.Close()

    If Me.Role.EndsWith(",") Then
      Me.Role.Remove(Me.Role.Length - 1, 1)
    End If

    '' Only get the data once

    m_RowSecurityCollection.GetFromDB(Me.Role)
    If m_RowSecurityCollection.Count > 0 Then
      Me.RecordsFound = True
    Else
      Me.RecordsFound = False
    End If

  End Sub

  ' Methods
  Private Sub MatchCriteria()
    ' Every field of every table is offered to every rule, so clauses follow table and field
    ' order, and one rule can match fields in several tables.
    For Each Tbl As Table In DatabaseTables
      For Each TableColumn As DatabaseFieldDefinition In Tbl.Fields
        BuildRecordSelection(Tbl.Name, TableColumn.Name, TableColumn)
      Next
    Next
  End Sub
  Private Sub BuildRecordSelection(ByVal Table As String, _
                                   ByVal TableColumn As String, _
                                   ByVal ColumnDefinition As DatabaseFieldDefinition)
    ' Derives a bare column name to compare with the rule's Column: the text after the first dot,
    ' with a trailing brace dropped. For example, x.Name} gives Name, and a name with no dot is
    ' used as is. The clause itself still writes the raw TableColumn.
    Dim DotPosition As Integer = TableColumn.IndexOf(".")
    Dim Column As String = ""

    If DotPosition >= 0 Then
      If TableColumn.EndsWith(".") Then
        If TableColumn.Length > 1 Then
          Column = TableColumn.Remove(TableColumn.Length - 1, 1)
        ElseIf TableColumn.Length = 1 Then
          Column = TableColumn
        End If
      ElseIf DotPosition < TableColumn.Length Then
        Column = TableColumn.Substring(DotPosition + 1)
      End If
    Else
      Column = TableColumn
    End If

    If Column.EndsWith("}") AndAlso Column.Length > 1 Then
      Column = Column.Remove(Column.Length - 1, 1)
    End If

    Dim Rs As RowSecurity
    Dim FolderMatched As Boolean = False
    Dim TableMatched As Boolean = False
    Dim ColumnMatched As Boolean = False
    ' Folder and table match either exactly or through a rule value of ALL, but the column must
    ' match exactly. All of these comparisons ignore case.
    For Each Rs In m_RowSecurityCollection
      If Rs.Folder.ToUpper() = Me.Folder.ToUpper() Then
        FolderMatched = True
      ElseIf Rs.Folder.ToUpper() = "ALL" Then
        FolderMatched = True
      Else
        FolderMatched = False
      End If
      If Rs.Table.ToUpper() = Table.ToUpper() Then
        TableMatched = True
      ElseIf Rs.Table.ToUpper() = "ALL" Then
        TableMatched = True
      Else
        TableMatched = False
      End If
      If Rs.Column.ToUpper() = Column.ToUpper() Then
        ColumnMatched = True
      Else
        ColumnMatched = False
      End If
      If FolderMatched = True And TableMatched = True And ColumnMatched = True Then ' Row security matched
        Dim CompareValue As String
        If m_MatchCount > 0 Then
          m_RowSecurityOnlySelection &= " AND "
        End If

        CompareValue = Rs.Value

        ' @USERID is replaced by the User column of this user's Users row, and @USERID2 to
        ' @USERID5 by UserID2 to UserID5. A null column gives an empty value, and any other
        ' @USERID text is kept as written. After the role-list constructor, _UserID is 0.
        ' Apostrophes in the user's value are doubled, as a Crystal string literal needs, so
        ' O'Brien is written 'O''Brien'. A value that starts with a quote is already quoted
        ' (a quoted value or list) and is kept as it is.
        If CompareValue.ToUpper.StartsWith("@USERID") Then
          ' Need to get values from user table
          Dim Reader As IDataReader
          Reader = GeneralSQL.GetDataReader("SELECT * FROM Users WHERE UserID = " & _UserID)
          Dim UserID2 As String = ""
          Dim User As String = ""
          Dim UserID3 As String = ""
          Dim UserID4 As String = ""
          Dim UserID5 As String = ""

          ' With no Users row every value stays empty, and with several rows the last one read
          ' wins.
          Do While Reader.Read = True
            If Not IsDBNull(Reader("UserID2")) Then
              UserID2 = Reader("UserID2").ToString
            Else
              UserID2 = ""
            End If

            If Not IsDBNull(Reader("UserID3")) Then
              UserID3 = Reader("UserID3").ToString
            Else
              UserID3 = ""
            End If


            If Not IsDBNull(Reader("UserID4")) Then
              UserID4 = Reader("UserID4").ToString
            Else
              UserID4 = ""
            End If


            If Not IsDBNull(Reader("UserID5")) Then
              UserID5 = Reader("UserID5").ToString
            Else
              UserID5 = ""
            End If


            User = Reader("User").ToString
          Loop

          Reader.Close()
          Select Case CompareValue.ToUpper
            Case "@USERID2"
              CompareValue = UserID2
            Case "@USERID3"
              CompareValue = UserID3
            Case "@USERID4"
              CompareValue = UserID4
            Case "@USERID5"
              CompareValue = UserID5
            Case "@USERID"
              CompareValue = User
          End Select
          If Not CompareValue.StartsWith("'") Then CompareValue = CompareValue.Replace("'", "''")
        End If

        ' IN turns the value into equality tests joined by OR inside brackets. Every other
        ' operator writes a single clause made of field, operator and value, such as
        ' {Table.TableColumn} > 5.
        If Rs.RowOperator = "IN" Then
          Dim Segment As String = ""
          Dim x As Integer = 0
          m_RowSecurityOnlySelection &= "("
          If CompareValue.StartsWith("'") Then
            ' Takes the text between each pair of quotes. For 'A','B', the first pass reads A
            ' between positions 0 and 2 and cuts the value to ,'B'. The second pass reads B, and
            ' since nothing follows its closing quote the value is emptied. On a string field this
            ' gives ({T.C} = 'A' OR {T.C} = 'B' ).
            Do While CompareValue.Length > 0
              Dim FirstQuote As Integer = CompareValue.IndexOf("'", 0)
              Dim SecondQuote As Integer = CompareValue.IndexOf("'", FirstQuote + 1)
              ' An unmatched opening quote produces no clause, and the value is then emptied to
              ' end the loop.
              If SecondQuote > 0 Then
                Segment = CompareValue.Substring(FirstQuote + 1, SecondQuote - 1 - FirstQuote)
                If x > 0 Then
                  m_RowSecurityOnlySelection &= " OR "
                End If
                m_RowSecurityOnlySelection &= "{" & Table & "." & TableColumn & "} = " & CheckForQuotes(Segment.Trim, ColumnDefinition)
              Else
                Segment = ""
              End If
              x += 1
              If SecondQuote > 0 AndAlso CompareValue.Length > SecondQuote + 1 Then
                If FirstQuote >= 0 Then
                  CompareValue = CompareValue.Remove(0, SecondQuote + 1)
                End If
              Else
                CompareValue = ""
              End If
            Loop
          Else
            ' Unquoted lists are split on commas with each item trimmed, so 1, 2 on a number field
            ' gives ({T.C} = 1 OR {T.C} = 2 ).
            Dim Segments() As String = CompareValue.Split(","c)
            Dim z As Integer = 1
            For Each Segment In Segments
              Segment = Segment.Trim
              m_RowSecurityOnlySelection &= "{" & Table & "." & TableColumn & "} = " & CheckForQuotes(Segment, ColumnDefinition)
              If z < Segments.Length Then
                m_RowSecurityOnlySelection &= " OR "
              End If
              z += 1
            Next
          End If
          m_RowSecurityOnlySelection &= " )"
        Else
          m_RowSecurityOnlySelection &= "{" & Table & "." & TableColumn & "} " & Rs.RowOperator & " " & CheckForQuotes(CompareValue, ColumnDefinition)
        End If
        m_MatchCount += 1
      End If
    Next
  End Sub
  ''' <summary>
  ''' Wraps only string-field values in single quotes, adding each missing end separately, so abc
  ''' becomes 'abc' and 'abc also becomes 'abc'. A value that starts or ends with a double quote
  ''' keeps that end as it is. Values of other field types are returned unchanged.
  ''' </summary>
  Private Shared Function CheckForQuotes(ByVal ColumnValue As String, _
                                         ByVal ColumnDefinition As FieldDefinition) As String
    Dim NewColumnValue As String = ColumnValue ' Just in case

    If ColumnDefinition.ValueType = FieldValueType.StringField Then
      If ColumnValue.StartsWith("'") = False And ColumnValue.StartsWith("""") = False Then
        NewColumnValue = "'" & NewColumnValue
      End If
      If ColumnValue.EndsWith("'") = False And ColumnValue.EndsWith("""") = False Then
        NewColumnValue &= "'"
      End If
    End If
    Return NewColumnValue
  End Function
  ''' <summary>
  ''' With an existing formula {A.B} = 1 and one matched clause X, the result is ({A.B} = 1) AND X.
  ''' With no existing formula the result is X alone, and with no match the existing formula is
  ''' returned unchanged.
  ''' </summary>
  Public Function GetRowSecurity() As String
    Dim NewSelectionFormula As New StringBuilder
    Dim LogFile As RSLog
    MatchCriteria()
    If m_MatchCount > 0 Then
      ' Logging happens only when IsTraceLogOn returns True. Each block opens and closes its own
      ' RSLog, so the file is not held open between calls.
      If IsTraceLogOn() Then
        LogFile = New RSLog
        LogFile.WriteComment("Row security exists for this report")
        LogFile.Close()
      End If

      If Me.ExistingSelectionFormula.Length > 0 Then
        NewSelectionFormula.Append("(")
        NewSelectionFormula.Append(Me.ExistingSelectionFormula)
        NewSelectionFormula.Append(") AND ")
        NewSelectionFormula.Append(m_RowSecurityOnlySelection)
      Else
        NewSelectionFormula.Append(m_RowSecurityOnlySelection)
      End If
    Else
      NewSelectionFormula.Append(Me.ExistingSelectionFormula)
    End If

    If IsTraceLogOn() Then
      LogFile = New RSLog
      LogFile.WriteEntry("ReportRowSecurity.GetRowSecurity()", "ExistingSelectionCriteria", Me.ExistingSelectionFormula)
      LogFile.WriteEntry("ReportRowSecurity.GetRowSecurity()", "RowSecuritySelectionCriteria", m_RowSecurityOnlySelection)
      LogFile.WriteEntry("ReportRowSecurity.GetRowSecurity()", "CombinedSelectionCriteria", NewSelectionFormula.ToString)
      LogFile.Close()
    End If
    Return NewSelectionFormula.ToString
  End Function

 
End Class
