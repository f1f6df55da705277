''' <summary>
''' Holds one alert rule for a job: a report column written as {Table.Field}, a comparison operator,
''' a value and a receiver email. The rule is filled either by the six-argument constructor or by
''' the empty constructor followed by the property setters. GetSelectionCriteria turns the rule into
''' a selection formula. It finds the report field whose braced name equals the stored column and
''' formats the value to suit that field's type. AlertDetailCollection builds these objects from
''' database rows and gives each one the column it was constructed with.
''' </summary>
Public Class AlertDetail

    Private m_AlertDetailId As Integer = 0
    Private m_JobId As Integer = 0
    Private m_AlertTableColumn As String = ""
    Private m_Operator As String = ""
    Private m_SelectionValue As String = ""
    Private m_ReceiverEmail As String = ""

#Region " Properties "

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

#End Region

    Public Sub New(ByVal AlertDetailId As Integer, _
                            ByVal JobId As Integer, _
                            ByVal AlertTableColumn As String, _
                            ByVal AlertOperator As String, _
                            ByVal SelectionValue As String, _
                            ByVal ReceiverEmail As String)

        m_AlertDetailId = AlertDetailId
        m_JobId = JobId
        m_AlertTableColumn = AlertTableColumn
        m_Operator = AlertOperator
        m_SelectionValue = SelectionValue
        m_ReceiverEmail = ReceiverEmail

    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Scans every field of every table and does not stop at the first match, so a later matching
    ''' field overwrites what an earlier one set. When no field matches, or the matching field has a
    ''' type not handled below, the value part is empty and the result ends with the operator and a
    ''' trailing space.
    ''' </summary>
    Public Function GetSelectionCriteria(ByRef ReportTables As CrystalDecisions.CrystalReports.Engine.Tables) As String

        '   Find the report field that corresponds to the alert column.
        '   This reference is needed to find the type of the field

        Dim objTable As CrystalDecisions.CrystalReports.Engine.Table
        Dim objField As CrystalDecisions.CrystalReports.Engine.DatabaseFieldDefinition
        Dim strValue As String = ""

        '   Use the IEnumerator functionality to obtain the next table in the collection

        For Each objTable In ReportTables

            For Each objField In objTable.Fields

                ' Because of the braced form, m_AlertTableColumn must be stored exactly as, for
                ' example, {Orders.Amount} for a field named Amount in table Orders.
                If "{" & objField.TableName & "." & objField.Name & "}" = m_AlertTableColumn Then

                    '   Cater for different field value types

                    Select Case objField.ValueType

                        Case CrystalDecisions.[Shared].FieldValueType.StringField
                            ' String values are quoted and inner quotes doubled: it's becomes
                            ' 'it''s'.
                            strValue = "'" & m_SelectionValue.Replace("'", "''") & "'"
                        Case CrystalDecisions.[Shared].FieldValueType.CurrencyField
                            ' Currency, number and integer fields of every width take the value
                            ' unquoted, so the stored text must already be a numeric literal.
                            strValue = m_SelectionValue
                        Case CrystalDecisions.[Shared].FieldValueType.NumberField
                            strValue = m_SelectionValue
                        Case CrystalDecisions.[Shared].FieldValueType.Int8sField, CrystalDecisions.[Shared].FieldValueType.Int8uField
                            strValue = m_SelectionValue
                        Case CrystalDecisions.[Shared].FieldValueType.Int16sField, CrystalDecisions.[Shared].FieldValueType.Int16uField
                            strValue = m_SelectionValue
                        Case CrystalDecisions.[Shared].FieldValueType.Int32sField, CrystalDecisions.[Shared].FieldValueType.Int32uField
                            strValue = m_SelectionValue
                        Case CrystalDecisions.[Shared].FieldValueType.BooleanField
                            ' Stored flags 1 and 0 become True and False; any other text, such as
                            ' True, is passed through unchanged.
                            If m_SelectionValue = "1" Then
                                strValue = "True"
                            ElseIf m_SelectionValue = "0" Then
                                strValue = "False"
                            Else
                                strValue = m_SelectionValue
                            End If
                        Case CrystalDecisions.[Shared].FieldValueType.DateField, CrystalDecisions.[Shared].FieldValueType.DateTimeField
                            ' Date and date-time values are wrapped in # delimiters with no
                            ' reformatting of the stored text.
                            strValue = "#" & m_SelectionValue & "#"

                    End Select

                End If

            Next

        Next

        ' Example: column {Orders.Amount}, operator > and value 100 on a number field give
        ' {Orders.Amount} > 100.
        Return m_AlertTableColumn & " " & m_Operator & " " & strValue

    End Function

End Class
