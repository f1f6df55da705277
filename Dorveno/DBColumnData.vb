''' <summary>
''' Turns values into SQL literal text for building statements: an instance formats input by its
''' DBDataType, which defaults to a string, while the shared helpers format strings, Booleans and
''' dates directly. The Boolean and date helpers ask FenreNix.GeneralSQL.GetDatabaseType for the
''' database type on each call and choose SQL Server or Access syntax. Any other database type is
''' logged through EVSATOLog and gets a fallback value. String values are quoted with embedded
''' single quotes doubled, and empty input becomes NULL.
''' </summary>
Public Class DBColumnData

    Private _DBDataType As DataType
    Public Property DBDataType() As DataType
        Get
            Return (_DBDataType)
        End Get
        Set(ByVal Value As DataType)
            _DBDataType = Value
        End Set
    End Property

    ''' <summary>
    ''' New instances are treated as strings until DBDataType is set.
    ''' </summary>
    Public Sub New()
        DBDataType = DataType.DBString
    End Sub

    Public Function FormatForSQL(ByVal FormInput As String) As String

        Dim sb As New Text.StringBuilder

        Select Case DBDataType
            Case DataType.DBString
                ' In VB a String compared with = Nothing is true for both Nothing and the empty
                ' string, so either becomes the unquoted NULL keyword.
                If FormInput = Nothing Then
                    sb.Append("NULL")
                ElseIf FormInput.Length = 0 Then
                    sb.Append("NULL")
                Else
                    sb.Append("'")
                    ' Doubling each single quote keeps the value inside the literal, so it's
                    ' becomes 'it''s'.
                    sb.Append(FormInput.Replace("'", "''"))
                    sb.Append("'")
                End If

            Case DataType.DBNumber
                If FormInput.Length = 0 Then
                    sb.Append("NULL")
                Else
                    Dim ParsedNumber As Decimal
                    ' Float with the invariant culture accepts a sign, a dot as decimal point, an
                    ' exponent and surrounding spaces but no thousands separators, so 1.5e3 passes
                    ' while 1,000 throws.
                    If Not Decimal.TryParse(FormInput, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, ParsedNumber) Then
                        Throw New ArgumentException("Value is not a number.", "FormInput")
                    End If
                    ' The caller's original text is written, not the parsed Decimal, so 1.5e3
                    ' reaches the SQL as 1.5e3.
                    sb.Append(FormInput)
                End If

        End Select

        Return (sb.ToString)

    End Function

    Public Shared Function FormatBoolean(ByVal ValueToConvert As Boolean) As String
        Dim ReturnValue As String

        Dim DatabaseType As String = FenreNix.GeneralSQL.GetDatabaseType

        ' SQL Server stores true as 1 while Access uses -1; false is 0 in both, and an unsupported
        ' database also yields 0 after logging.
        Select Case DatabaseType
            Case "SQLServer"
                If ValueToConvert Then
                    ReturnValue = "1"
                Else
                    ReturnValue = "0"
                End If

            Case "Access"
                If ValueToConvert Then
                    ReturnValue = "-1"
                Else
                    ReturnValue = "0"
                End If

            Case Else
                Dim Log As EVSATOLog = New EVSATOLog
                Log.WriteComment("Unsupported database")
                Log.WriteEntry("SqlHelper.FormatBoolean(ValueToConvert)", "Database", ValueToConvert.ToString)
                Log.Close()
                ReturnValue = "0"
        End Select

        Return ReturnValue

    End Function

    Public Shared Function GetDBStringBoolean(ByVal ValueToConvert As Boolean) As String

        Dim sb As New Text.StringBuilder

        ' Always a quoted Y or N regardless of database type, for columns that store flags as
        ' characters.
        sb.Append("'")

        If ValueToConvert Then
            sb.Append("Y")
        Else
            sb.Append("N")
        End If

        sb.Append("'")

        Return sb.ToString

    End Function

    Public Shared Function FormatStringForSQL(ByVal FormInput As String) As String

        Dim sb As New Text.StringBuilder

        If FormInput = Nothing Then
            sb.Append("NULL")
        ElseIf FormInput.Length = 0 Then
            sb.Append("NULL")
        Else
            sb.Append("'")
            sb.Append(FormInput.Replace("'", "''"))
            sb.Append("'")
        End If

        Return (sb.ToString)

    End Function

    Public Shared Function FormatDate(ByVal ValueToConvert As Date) As String
        Dim ReturnValue As String
        Dim DatabaseType As String = FenreNix.GeneralSQL.GetDatabaseType
        ReturnValue = ""
        Select Case DatabaseType
            Case "SQLServer"
                ' Rebuilding the Date drops milliseconds, and the invariant culture keeps the
                ' separators literal, giving a quoted yyyyMMdd HH:mm:ss value.
                Dim dtFormating As Date = New Date(ValueToConvert.Year, ValueToConvert.Month, ValueToConvert.Day, ValueToConvert.Hour, ValueToConvert.Minute, ValueToConvert.Second)
                ReturnValue = "'" & dtFormating.ToString("yyyyMMdd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
            Case "Access"
                ' Access takes #-delimited dates; the parts are joined without padding, so month 3
                ' and minute 5 appear as 3 and 5.
                ReturnValue = "#" & ValueToConvert.Year & "/" & ValueToConvert.Month & "/" & ValueToConvert.Day & " " & ValueToConvert.Hour & ":" & ValueToConvert.Minute & ":" & ValueToConvert.Second & "#"
            ' An unsupported database returns an empty string after logging.
            Case Else
                Dim Log As EVSATOLog = New EVSATOLog
                Log.WriteComment("Unsupported Datebase")
                Log.WriteEntry("DBColumnData.FormatDate(ValueToConvert)", "Database", ReturnValue)
                Log.Close()
        End Select

        Return ReturnValue

    End Function

    Public Enum DataType
        DBString = 0
        DBNumber = 1
        DBBoolean = 3
    End Enum

End Class
