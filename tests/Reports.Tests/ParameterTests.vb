Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Dorveno.CR

Public Class ParameterTests

    ''' <summary>
    ''' Amount is declared before Region, so position 0 of a parameter array fills the Amount range
    ''' and position 1 fills the Region list.
    ''' </summary>
    Private Shared ReadOnly OrdersXml As String =
        "<report title=""Orders""><selection>{Orders.Region} = {?Region} and {Orders.Amount} in {?Amount}</selection>" &
        "<parameter name=""Amount"" type=""number"" kind=""range"" multiple=""true""/>" &
        "<parameter name=""Region"" multiple=""true""/>" &
        Rpt.OrdersTable("", "North:20", "South:80", "East:50", "North:500") & "</report>"

    <Fact>
    Public Sub ArrayValuesSetDiscreteListAndRangeAndFilterTheExport()
        Dim doc As ReportDocument = Rpt.Open("params1", OrdersXml)
        ' "~" separates the ends of a range and ";" separates discrete values.
        Call New CrystalReportParameter().EnterParametersFromArray(doc, New String() {"10~100", "North;South"})

        Dim range As ParameterRangeValue = doc.DataDefinition.ParameterFields("Amount").CurrentValues(0)
        Assert.Equal(New Object() {"10", "100"}, New Object() {range.StartValue, range.EndValue})
        Assert.Equal(2, doc.DataDefinition.ParameterFields("Region").CurrentValues.Count)
        ' With Region North or South and Amount from 10 to 100, North 20 and South 80 pass, East
        ' 50 fails on region, and North 500 fails on amount.
        Assert.Equal(New String() {"""North"",""20""", """South"",""80"""}, Rpt.CsvRows(doc))
    End Sub

    <Fact>
    Public Sub SPNullTextBecomesANullDiscreteValue()
        Dim doc As ReportDocument = Rpt.Open("params2", OrdersXml)
        ' The literal text "SPNull" is stored as a Nothing discrete value, not as text.
        CrystalReportParameter.SetParameterDiscreteWithReport(doc, "Region", New Object() {"North", "SPNull"})

        Dim values As ParameterValues = doc.DataDefinition.ParameterFields("Region").CurrentValues
        Assert.Equal("North", CType(values(0), ParameterDiscreteValue).Value)
        Assert.Null(CType(values(1), ParameterDiscreteValue).Value)
    End Sub

    <Fact>
    Public Sub EmptyRangeTextIsSkippedKeepingLaterValuesAlignedAndTheExportIsRefused()
        Dim doc As ReportDocument = Rpt.Open("params3", OrdersXml)
        ' The empty first entry leaves Amount with no values, while "North" still goes to Region
        ' at position 1.
        Call New CrystalReportParameter().EnterParametersFromArray(doc, New String() {"", "North"})

        Assert.Equal(0, doc.DataDefinition.ParameterFields("Amount").CurrentValues.Count)
        Assert.Equal("North", CType(doc.DataDefinition.ParameterFields("Region").CurrentValues(0), ParameterDiscreteValue).Value)
        ' Exporting with an unset parameter throws, and the message names Amount.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() Rpt.CsvRows(doc))
        Assert.Contains("Missing parameter values: Amount", ex.Message)
    End Sub

    <Fact>
    Public Sub RangeTextUsesTheFirstTwoParts()
        Dim doc As ReportDocument = Rpt.Open("params4", OrdersXml)
        ' From "20~80~500" only 20 and 80 are used; the start is exclusive and the end inclusive.
        CrystalReportParameter.SetParameterRangeWithReport(doc, "Amount", New Object() {"20~80~500"}, RangeBoundType.BoundExclusive, RangeBoundType.BoundInclusive, "")
        CrystalReportParameter.SetParameterDiscreteWithReport(doc, "Region", New Object() {"North", "South", "East"})

        Dim range As ParameterRangeValue = doc.DataDefinition.ParameterFields("Amount").CurrentValues(0)
        Assert.Equal(New Object() {"20", "80"}, New Object() {range.StartValue, range.EndValue})
        ' South 80 passes because the end is inclusive, East 50 lies inside the range, and North
        ' 500 lies beyond it.
        Assert.Equal(New String() {"""South"",""80""", """East"",""50"""}, Rpt.CsvRows(doc))   ' 20 itself is excluded
    End Sub

End Class
