Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>
''' Holds the alert conditions of one job keyed by AlertDetailId; every entry gets the table column
''' passed to the constructor, not one read from the database.
''' </summary>
Public Class AlertDetailCollection : Implements ICollection

    Private m_Alerts As Hashtable = New Hashtable()
    Private m_AlertTableColumn As String

    Sub New(ByVal AlertTableColumn As String)
        m_AlertTableColumn = AlertTableColumn
    End Sub

    Public Sub Add(ByVal JobId As Integer, ByVal AlertDetailId As Integer, ByVal AlertOperator As String, _
                   ByVal SelectionValue As String, ByVal ReceiverEmail As String)
        Dim alert As New AlertDetail(AlertDetailId, JobId, m_AlertTableColumn, AlertOperator, SelectionValue, _
                                     ReceiverEmail)
        ' Hashtable.Add throws ArgumentException on a repeated ID, so calling GetFromDB twice for
        ' the same job on one collection fails on the first row already held.
        m_Alerts.Add(alert.AlertDetailId, alert)
    End Sub

    Public Sub GetFromDB(ByVal JobId As Integer)
        Dim sql As String
        Dim dr As OleDbDataReader
        ' JobId is an Integer, so concatenating it into the SQL needs no quoting.
        sql = "SELECT * FROM AlertDetail WHERE JobID = " & JobId
        ' GetDataReader passes database failures on to this caller; Close on the reader also
        ' closes its connection because it was opened with CloseConnection.
        dr = SQLHelper.GetDataReader(sql)
        While dr.Read
            ' GetInt32 needs non-null integer columns, while the three text columns go through
            ' ToString, so a DBNull in them becomes an empty string.
            Add(dr.GetInt32(dr.GetOrdinal("JobID")), dr.GetInt32(dr.GetOrdinal("AlertDetailID")), dr.Item("Operator").ToString, _
                dr.Item("SelectionValue").ToString, dr.Item("ReceiverEmail").ToString)
        End While
        dr.Close()
    End Sub

    Default Public ReadOnly Property AlertDetail(ByVal AlertDetailId As Integer) As AlertDetail
        Get
            ' A missing ID gives Nothing from the Hashtable, so this returns Nothing rather than
            ' throwing.
            Return CType(m_Alerts.Item(AlertDetailId), AlertDetail)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return m_Alerts.Count
        End Get
    End Property

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        ' Copying always throws; callers must enumerate instead.
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return m_Alerts.IsSynchronized
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.ICollection.GetEnumerator
        ' Enumeration yields the AlertDetail values in Hashtable order, which follows neither
        ' insertion nor ID order.
        Return m_Alerts.Values.GetEnumerator
    End Function

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return m_Alerts.SyncRoot
        End Get
    End Property
End Class

Public Class AlertDetail

    Private m_AlertDetailId As Integer = 0
    Private m_JobId As Integer = 0
    ''' <summary>
    ''' Compared against fields written as {Table.Field} in GetSelectionCriteria, so it must use
    ''' that exact form and casing to match.
    ''' </summary>
    Private m_AlertTableColumn As String = ""
    Private m_Operator As String = ""
    Private m_SelectionValue As String = ""
    Private m_ReceiverEmail As String = ""


    Public Sub New(ByVal AlertDetailId As Integer, ByVal JobId As Integer, ByVal AlertTableColumn As String, _
                   ByVal AlertOperator As String, ByVal SelectionValue As String, ByVal ReceiverEmail As String)
        m_AlertDetailId = AlertDetailId
        m_JobId = JobId
        m_AlertTableColumn = AlertTableColumn
        m_Operator = AlertOperator
        m_SelectionValue = SelectionValue
        m_ReceiverEmail = ReceiverEmail
    End Sub

    Public Sub New()
        ' Default constructor
    End Sub

    Public Property AlertDetailId() As Integer
        Get
            Return m_AlertDetailId
        End Get
        Set(ByVal Value As Integer)
            m_AlertDetailId = Value
        End Set
    End Property

    Public Property JobId() As Integer
        Get
            Return m_JobId
        End Get
        Set(ByVal Value As Integer)
            m_JobId = Value
        End Set
    End Property

    Public Property AlertOperator() As String
        Get
            Return m_Operator
        End Get
        Set(ByVal Value As String)
            m_Operator = Value
        End Set
    End Property

    Public Property AlertTableColumn() As String
        Get
            Return m_AlertTableColumn
        End Get
        Set(ByVal Value As String)
            m_AlertTableColumn = Value
        End Set
    End Property

    Public Property SelectionValue() As String
        Get
            Return m_SelectionValue
        End Get
        Set(ByVal Value As String)
            m_SelectionValue = Value
        End Set
    End Property

    Public Property ReceiverEmail() As String
        Get
            Return m_ReceiverEmail
        End Get
        Set(ByVal Value As String)
            m_ReceiverEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a Crystal record selection clause from the column, operator and value by finding the
    ''' report field named by the column and formatting the value for its type. For example, column
    ''' {Orders.Status}, operator = and value O'Brien on a string field give {Orders.Status} =
    ''' 'O''Brien'.
    ''' </summary>
    Public Function GetSelectionCriteria(ByRef ReportTables As Tables) As String
        Dim selectionCriteria As String = ""
        Dim columnName As String = ""
        Dim dtf As DatabaseFieldDefinition
        Dim Table As CrystalDecisions.CrystalReports.Engine.Table

        For Each Table In ReportTables
            For Each dtf In Table.Fields
                columnName = "{" & dtf.TableName & "." & dtf.Name & "}"
                ' The comparison is exact and case-sensitive; when several tables hold a match the
                ' last one wins, and with no match the value part stays empty, leaving only the
                ' column and operator.
                If columnName = m_AlertTableColumn Then
                    Select Case dtf.ValueType
                        Case FieldValueType.StringField
                            ' Single quotes are doubled so a quote in the value cannot end the
                            ' string literal.
                            selectionCriteria = "'" & Replace(m_SelectionValue, "'", "''") & "'"
                        Case FieldValueType.CurrencyField
                            ' Numeric and currency values are inserted as stored, without quotes
                            ' or checks.
                            selectionCriteria = m_SelectionValue
                        Case FieldValueType.NumberField
                            selectionCriteria = m_SelectionValue
                        Case FieldValueType.Int8sField, FieldValueType.Int8uField
                            selectionCriteria = m_SelectionValue
                        Case FieldValueType.Int16sField, FieldValueType.Int16uField
                            selectionCriteria = m_SelectionValue
                        Case FieldValueType.Int32sField, FieldValueType.Int32uField
                            selectionCriteria = m_SelectionValue
                        Case FieldValueType.BooleanField
                            ' Stored 1 and 0 become True and False; any other text, such as True
                            ' itself, is passed through unchanged.
                            If m_SelectionValue = "1" Then
                                selectionCriteria = "True"
                            ElseIf m_SelectionValue = "0" Then
                                selectionCriteria = "False"
                            Else
                                selectionCriteria = m_SelectionValue
                            End If
                        Case FieldValueType.DateField, FieldValueType.DateTimeField
                            ' Dates are placed between # signs, the delimiters of a Crystal date
                            ' literal; field types not listed here leave the value empty.
                            selectionCriteria = "#" & m_SelectionValue & "#"
                    End Select
                End If
            Next dtf
        Next

        selectionCriteria = m_AlertTableColumn & " " & m_Operator & " " & selectionCriteria

        Return selectionCriteria
    End Function

    ''' <summary>
    ''' Rewrites operator, value and recipient of one row by ID; the column is not stored by this
    ''' update. The value is quoted here by doubling single quotes, while the other two go through
    ''' FormatForSQL.
    ''' </summary>
    Public Shared Sub UpdateDB(ByVal AlertDetailId As Integer, ByVal AlertOperator As String, _
                               ByVal SelectionValue As String, ByVal ReceiverEmail As String)
        Dim param As New DBColumnData
        Dim sql As New System.Text.StringBuilder

        sql.Append("UPDATE AlertDetail SET Operator = ")
        sql.Append(param.FormatForSQL(AlertOperator))
        sql.Append(", SelectionValue = '")
        sql.Append(Replace(SelectionValue, "'", "''"))
        sql.Append("', ReceiverEmail = ")
        sql.Append(param.FormatForSQL(ReceiverEmail))
        sql.Append(" WHERE AlertDetailID = ")
        sql.Append(AlertDetailId)
        ' ExecuteSQLCommand logs errors and returns 0 instead of throwing, and the count is
        ' discarded, so the caller gets no signal whether any row changed.
        SQLHelper.ExecuteSQLCommand(sql.ToString)
    End Sub

    Public Shared Sub InsertIntoDb(ByVal JobId As Integer, ByVal AlertOperator As String, _
                                   ByVal SelectionValue As String, ByVal ReceiverEmail As String)
        Dim param As New DBColumnData
        Dim sql As New System.Text.StringBuilder

        ' AlertDetailID is left out of the column list, so the new row's ID is not set by this
        ' statement.
        sql.Append("INSERT INTO AlertDetail (JobID, Operator, SelectionValue, ReceiverEmail) ")
        sql.Append(" VALUES (")
        sql.Append(JobId)
        sql.Append(", ")
        sql.Append(param.FormatForSQL(AlertOperator))
        sql.Append(", '")
        sql.Append(Replace(SelectionValue, "'", "''"))
        sql.Append("', ")
        sql.Append(param.FormatForSQL(ReceiverEmail))
        sql.Append(")")
        SQLHelper.ExecuteSQLCommand(sql.ToString)
    End Sub

    Public Shared Sub DeleteFromDB(ByVal AlertDetailId As Integer)
        Dim sql As String

        ' Deletes one condition by ID; as with the update, errors are logged, not thrown.
        sql = "DELETE FROM AlertDetail WHERE AlertDetailID = " & AlertDetailId
        SQLHelper.ExecuteSQLCommand(sql)
    End Sub

    Public Shared Sub DeleteFromDBByJobId(ByVal JobId As Integer)
        Dim sql As String

        ' Removes every condition of the job; a job with none deletes nothing and does not fail.
        sql = "DELETE FROM AlertDetail WHERE JobID = " & JobId
        SQLHelper.ExecuteSQLCommand(sql)
    End Sub
End Class
