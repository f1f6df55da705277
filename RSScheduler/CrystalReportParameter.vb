' Feeds values into Crystal Reports parameter fields and turns date tokens into date strings. Both
' setters build a ParameterValues collection and apply it to a parameter of the main report, or of
' a subreport when a name is given. One setter uses discrete values; the other uses ranges parsed
' from "start~end" strings. CalculateDateToken maps a token to a short date or a semicolon-joined
' start;end pair, with weeks running Sunday to Saturday.
#Region " Imports "
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

#End Region

Public Class CrystalReportParameter

#Region " Discription of function SetParameterDiscrete"
    '
    ' Function:				
    ' Method Type:			Three
    ' Syntax:				SetParameterDiscreteWithReport( oReport As ReportDocument,  ParameterName As String,  Values As Object(),  SubreportName As String)
    ' Returns:				
    ' Parameters:			
    ' Throws:				
    ' Documentation:		Sets a discrete parameter
    ' Change Log:
    '   1) Created 11/6/07
    '
#End Region

    ''' <summary>
    ''' Does nothing when the parameter name is empty or Values is Nothing; an empty SubreportName
    ''' targets the main report's parameter.
    ''' </summary>
    Public Shared Sub SetParameterDiscreteWithReport(ByVal oReport As ReportDocument, ByVal ParameterName As String, ByVal Values() As Object, Optional ByVal SubreportName As String = "")
        'Making Multiple selections for a parameter.
        Dim pvcollection As New ParameterValues
        Dim pv As ParameterDiscreteValue
        Dim crParameterFieldDefinitions As ParameterFieldDefinitions
        Dim crParameterFieldDefinition As ParameterFieldDefinition
        Dim j As Integer
        If ParameterName.Length = 0 Or Values Is Nothing Then
            Exit Sub
        End If
        crParameterFieldDefinitions = oReport.DataDefinition.ParameterFields
        If SubreportName.Length > 0 Then
            crParameterFieldDefinition = crParameterFieldDefinitions.Item(ParameterName, SubreportName)
        Else
            crParameterFieldDefinition = crParameterFieldDefinitions.Item(ParameterName)
        End If

        For j = 0 To Values.Length - 1
            pv = New ParameterDiscreteValue
            ' "SPNull" marks a null entry; e.g. Values {5, "SPNull"} yields two discrete values, 5
            ' and Nothing.
            If Values(j).ToString = "SPNull" Then
                pv.Value = Nothing
            Else
                pv.Value = Values(j)
            End If

            pvcollection.Add(pv)
        Next

        ' The whole collection becomes the parameter's current values at once, so a multi-value
        ' parameter receives every entry.
        crParameterFieldDefinition.ApplyCurrentValues(pvcollection)
    End Sub

#Region " Discription of function SetParameterRange"
    '
    ' Function:				
    ' Method Type:			Three
    ' Syntax:				SetParameterRangeWithReport( oReport As ReportDocument,  ParameterName As String,  RangeValues As Object(),  LowerBoundType As RangeBoundType,  UpperBoundType As RangeBoundType,  SubreportName As String)
    ' Returns:				
    ' Parameters:			
    ' Throws:				
    ' Documentation:		A function to select a parameter to use within the text box for selecting within a 
    '   range
    ' Change Log:
    '   1) Created 11/6/07
    '
#End Region

    ''' <summary>
    ''' Each RangeValues entry is a "start~end" string, and every range shares the same lower and
    ''' upper bound types.
    ''' </summary>
    Public Shared Sub SetParameterRangeWithReport(ByRef oReport As ReportDocument, ByVal ParameterName As String, ByVal RangeValues() As Object, ByVal LowerBoundType As RangeBoundType, ByVal UpperBoundType As RangeBoundType, ByVal SubreportName As String)

        If ParameterName.Length = 0 Or RangeValues Is Nothing Then
            Exit Sub
        End If

        Dim crParameterRangeValue As ParameterRangeValue
        Dim StartValue As Object
        Dim EndValue As Object
        Dim RangeValuesArray() As String
        Dim i As Integer
        Dim pvcollection As New ParameterValues
        For i = 0 To RangeValues.Length - 1
            ' E.g. "1~10" gives start "1" and end "10", both kept as strings; later pieces are
            ' ignored, and an entry without '~' makes index 1 throw IndexOutOfRangeException.
            RangeValuesArray = RangeValues(i).ToString.Split("~"c)
            StartValue = RangeValuesArray(0)
            EndValue = RangeValuesArray(1)
            crParameterRangeValue = New ParameterRangeValue
            crParameterRangeValue.StartValue = StartValue
            crParameterRangeValue.EndValue = EndValue
            crParameterRangeValue.LowerBoundType = LowerBoundType
            crParameterRangeValue.UpperBoundType = UpperBoundType
            pvcollection.Add(crParameterRangeValue)
        Next
        If SubreportName.Length > 0 Then oReport.DataDefinition.ParameterFields.Item(ParameterName, SubreportName).ApplyCurrentValues(pvcollection) _
        Else oReport.DataDefinition.ParameterFields.Item(ParameterName).ApplyCurrentValues(pvcollection)

    End Sub

    ''' <summary>
    ''' Returns an empty string for any unlisted token; dates use the current culture's short date
    ''' format.
    ''' </summary>
    Public Shared Function CalculateDateToken(ByVal dateToken As String) As String
        Dim sDate As String = ""

        Select Case dateToken
            Case "CurrentDate"
                sDate = Date.Now.ToShortDateString
            Case "CurrentDateTime"
                sDate = Date.Now.ToShortDateString + " " + Date.Now.ToShortTimeString
            Case "FirstDayOfTheWeek"
                Dim oDate As Date = Date.Today
                ' DayOfWeek counts from Sunday as 0, so a Wednesday (3) moves back 3 days to
                ' Sunday.
                Dim DiffCurrentFirstDayofWeek As Integer = oDate.DayOfWeek - 0
                Dim StartOfWeek As Date = oDate.AddDays(-DiffCurrentFirstDayofWeek)
                sDate = StartOfWeek.ToShortDateString
            Case "LastDayOfTheWeek"
                Dim oDate As Date = Date.Today
                ' Moves 6 - DayOfWeek days forward to Saturday; Wednesday gives 3 - 6 = -3,
                ' negated to +3.
                Dim daysDiff As Integer = oDate.DayOfWeek - 6
                daysDiff = daysDiff * (-1)
                Dim EndOfWeek As Date = oDate.AddDays(daysDiff)
                sDate = EndOfWeek.ToShortDateString
            Case "LastWeek"
                Dim StartOfLastWeek As Date
                Dim EndOfLastWeek As Date
                Dim oDate As Date = Date.Today
                Dim DiffCurrentFirstDayofWeek As Integer = oDate.DayOfWeek - 0
                Dim StartOfThisWeek As Date = oDate.AddDays(-DiffCurrentFirstDayofWeek)
                ' Last week runs from the Sunday seven days before this week's Sunday to the
                ' Saturday six days after it.
                StartOfLastWeek = StartOfThisWeek.AddDays(-7)
                EndOfLastWeek = StartOfLastWeek.AddDays(6)
                sDate = StartOfLastWeek.ToShortDateString + ";" + EndOfLastWeek.ToShortDateString
            Case "MonthToDate"
                ' Month-to-date and year-to-date both end on today's date, with no time part.
                Dim StartOfMonth As Date = New Date(Now.Year, Now.Month, 1)
                sDate = StartOfMonth.ToShortDateString + ";" + Now.ToShortDateString
            Case "LastQuarter"
                sDate = ""
            Case "YearToDate"
                Dim StartOfYear As Date = New Date(Now.Year, 1, 1)
                sDate = StartOfYear.ToShortDateString + ";" + Now.ToShortDateString
        End Select

        Return sDate
    End Function
End Class
