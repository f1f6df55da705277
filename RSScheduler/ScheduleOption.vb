''' <summary>
''' Returns the OptionValue of the first row matching the job ID and description, or an empty string
''' when none matches. Quotes in the description are doubled, and the reader is closed in Finally.
''' </summary>
Public Class ScheduleOption
    Public Shared Function GetOptionValueByJobIDAndDescription(ByVal jobID As Integer, ByVal optionDescription As String) As String

        Dim dr As OleDb.OleDbDataReader

        dr = SQLHelper.GetDataReader("SELECT OptionValue FROM ScheduleOptions WHERE JobID = " & jobID & " AND OptionDescription = '" & Replace(optionDescription, "'", "''") & "'")
        Try
            If dr.Read Then
                Return dr("OptionValue").ToString
            Else
                Return String.Empty
            End If
        Finally
            dr.Close()
        End Try

    End Function
End Class
