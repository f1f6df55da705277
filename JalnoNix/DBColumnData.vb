' Shared helpers that render values as literal text for SQL built by string concatenation.
Imports System.Text

''' <summary>
''' Methods for manipulating and formatting column data fields.
''' </summary>
Public Class DBColumnData
	''' <summary>
	''' VB's = treats Nothing as equal to an empty string, so both return the bare keyword NULL. Any
	''' other text is wrapped in quotes with each quote doubled, so it's becomes 'it''s'.
	''' </summary>
	Shared Function FormatStringForSQL(ByVal FormInput As String) As String
		Dim sb As New StringBuilder()

		If FormInput = Nothing Then
			sb.Append("NULL")
		ElseIf FormInput.Length = 0 Then
			sb.Append("NULL")
		Else
			sb.Append("'")
			sb.Append(FormInput.Replace("'", "''"))
			sb.Append("'")
		End If

		Return sb.ToString()
	End Function

       Shared Function FormatDate(ByVal ValueToConvert As DateTime, ByVal databaseType As String) As String
           Dim ConvertedValue As String = ""
           Select Case databaseType
               Case "SQLServer"
                   ' Produces yyyyMMdd HH:mm:ss with invariant digits, and milliseconds are
                   ' dropped.
                   ConvertedValue = (New Date(ValueToConvert.Year, ValueToConvert.Month, ValueToConvert.Day, ValueToConvert.Hour, ValueToConvert.Minute, ValueToConvert.Second).ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
               Case "Access"
                   ' Parts are not zero-padded, so 9:05:07 becomes 9:5:7. A databaseType other
                   ' than these two returns an empty string.
                   ConvertedValue = ValueToConvert.Year & "/" & ValueToConvert.Month & "/" & ValueToConvert.Day & " " & ValueToConvert.Hour & ":" & ValueToConvert.Minute & ":" & ValueToConvert.Second
           End Select
           Return ConvertedValue
       End Function

End Class
