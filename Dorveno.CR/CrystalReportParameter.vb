Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports FenreNix

''' <summary>
''' Applies text values to a Crystal report's parameters and fills pick lists from per-user
''' lookup queries.
''' </summary>
Public Class CrystalReportParameter

    ''' <summary>
    ''' Used to enter no query parameters as passed.
    ''' Doesn't check to see if correct fields gets a value.
    ''' </summary>
    ''' <param name="oCrystalReport">Off of CrystalReportController</param>
    ''' <param name="Params">1D array of parameter values</param>
    Public Sub EnterParametersFromArray(ByVal oCrystalReport As ReportDocument, ByVal Params As String())

        Dim pf As ParameterFieldDefinition
        Dim p As Integer = 0, f As Integer
        f = oCrystalReport.ParameterFields.Count

        For Each pf In oCrystalReport.DataDefinition.ParameterFields

            ' Only main-report parameters (empty ReportName) use an entry of Params, so
            ' subreport parameters are skipped without advancing p. Params needs one entry per
            ' main-report parameter, in definition order, or Params(p) throws.
            If pf.ReportName = "" Then

                Dim tParam As String = Params(p)

                Dim n As String = pf.ParameterFieldName
                Dim aV As Object() = Nothing

                If pf.ReportName = "" Then

                    Select Case pf.DiscreteOrRangeKind
                        Case DiscreteOrRangeKind.DiscreteValue
                            ' A ";" at position 0 does not count as a separator. "a;b" gives
                            ' two values, while ";a" is set as the single value ";a".
                            If tParam.IndexOf(";") > 0 Then
                                ' Discrete Values are multi-valued parameters, so set each one here
                                aV = tParam.Split(Convert.ToChar(";"))
                                SetParameterDiscreteWithReport(oCrystalReport, n, aV)
                            Else
                                oCrystalReport.SetParameterValue(n, tParam)
                            End If

                        Case DiscreteOrRangeKind.RangeValue
                            ' Range Values have their values passed in with a ~ between the lower bound and the upper bound.
                            If tParam.IndexOf(";") > 0 Then
                                aV = tParam.Split(Convert.ToChar(";"))
                            ElseIf tParam.Length > 0 Then
                                aV = New Object() {tParam}
                            End If
                            If Not aV Is Nothing AndAlso n.Length > 0 Then
                                SetParameterRangeWithReport(oCrystalReport, n, aV, RangeBoundType.BoundInclusive, RangeBoundType.BoundInclusive, "")
                            End If
                        Case DiscreteOrRangeKind.DiscreteAndRangeValue
                    End Select
                    ' Advances for every main-report parameter, even when nothing was applied
                    ' (empty range text, DiscreteAndRangeValue), so later values stay aligned
                    ' with their parameters.
                    p = p + 1
                End If

            End If

        Next

    End Sub


    ''' <summary>
    ''' This will set a discrete value of parameters to be included in the Rowset.
    ''' For BOR/EOR, this will be called with each BOR/EOR call to build the rowset.
    ''' </summary>
    ''' <param name="oReport">The ReportDocument to apply the parameters to.</param>
    ''' <param name="ParameterName">Name of the Parameter as it appears in Crystal</param>
    ''' <param name="Values">An Object array of values to include within the parameter.</param>
    ''' <param name="SubreportName">OPTIONAL: Name of SubReport that parameter is on.</param>
    Public Shared Sub SetParameterDiscreteWithReport(ByVal oReport As ReportDocument, ByVal ParameterName As String, ByVal Values As Object(), Optional ByVal SubreportName As String = "")

        Dim oParameterFieldDefinition As ParameterFieldDefinition
        Dim oParameterValues As ParameterValues = New ParameterValues()
        Dim oDiscreteParameterValue As ParameterDiscreteValue

        Dim x As Integer = 0, y As Integer

        ' An empty name or a missing array returns without touching the report.
        If ParameterName.Length = 0 Or Values Is Nothing Then Exit Sub

        If SubreportName.Length > 0 Then
            oParameterFieldDefinition = oReport.DataDefinition.ParameterFields.Item(ParameterName, SubreportName)
        Else
            oParameterFieldDefinition = oReport.DataDefinition.ParameterFields.Item(ParameterName)
        End If

        y = Values.Length - 1

        For x = 0 To y
            oDiscreteParameterValue = New ParameterDiscreteValue()

            ' The literal text "SPNull" stands for a null value, and any other text is passed
            ' through unchanged.
            If Values(x).ToString = "SPNull" Then
                oDiscreteParameterValue.Value = Nothing
            Else
                oDiscreteParameterValue.Value = Values(x)
            End If
            oParameterValues.Add(oDiscreteParameterValue)
        Next

        ' All values are collected first and applied in one call, because the collection
        ' becomes the parameter's full set of current values.
        oParameterFieldDefinition.ApplyCurrentValues(oParameterValues)

    End Sub

    ''' <summary>
    ''' This will set a range value of parameters to be included in the Rowset.
    ''' For BOR/EOR, this will be called with each BOR/EOR call to build the rowset.
    ''' </summary>
    ''' <param name="oReport">The ReportDocument to apply the parameters to.</param>
    ''' <param name="ParameterName">Name of the Parameter as it appears in Crystal</param>
    ''' <param name="RangeValues">An Object array of Range Values to include within the parameter.
    ''' Each value holds the lower bound and the upper bound separated by a ~.
    ''' </param>
    ''' <param name="LowerBoundType">RangeBoundType Enum as specified by Crystal .Net Library</param>
    ''' <param name="UpperBoundType">RangeBoundType Enum as specified by Crystal .Net Library</param>
    ''' <param name="SubreportName">Optional name of subreport to apply parameter to.</param>
    Public Shared Sub SetParameterRangeWithReport(ByRef oReport As ReportDocument, ByVal ParameterName As String, ByVal RangeValues As Object(), ByVal LowerBoundType As RangeBoundType, ByVal UpperBoundType As RangeBoundType, ByVal SubreportName As String)

        Dim aV As String(), x As Integer, oRangeValue As ParameterRangeValue
        Dim v1 As Object, v2 As Object
        Dim oParameterValues As ParameterValues = New ParameterValues()


        If ParameterName.Length = 0 Or RangeValues Is Nothing Then Exit Sub

        For x = 0 To RangeValues.Length - 1
            ' Parts after the second are ignored, so "5~9~12" gives 5 to 9. Text without "~"
            ' makes aV(1) throw. Bounds stay strings.
            aV = RangeValues(x).ToString.Split(Convert.ToChar("~"))
            v1 = aV(0)
            v2 = aV(1)
            oRangeValue = New ParameterRangeValue()
            oRangeValue.StartValue = v1
            oRangeValue.EndValue = v2
            oRangeValue.LowerBoundType = LowerBoundType
            oRangeValue.UpperBoundType = UpperBoundType

            oParameterValues.Add(oRangeValue)

        Next

        ' All ranges are collected first and applied in one call, so every range is kept.
        If SubreportName.Length > 0 Then
            oReport.DataDefinition.ParameterFields.Item(ParameterName, SubreportName).ApplyCurrentValues(oParameterValues)
        Else
            oReport.DataDefinition.ParameterFields.Item(ParameterName).ApplyCurrentValues(oParameterValues)
        End If

    End Sub

    ''' <summary>
    ''' Fills Parameters that are already present in the Crystal Report
    ''' </summary>
    ''' <param name="DocID">DocID of Report</param>
    ''' <param name="crystalReportDocument">Crystal Report Document object</param>
    ''' <param name="oUser">Dorveno User object</param>
    Public Shared Sub FillRSDynamicParameters(ByVal DocID As Integer, ByRef crystalReportDocument As ReportDocument, ByVal oUser As User)

        For Each p As ParameterFieldDefinition In crystalReportDocument.DataDefinition.ParameterFields
            If p.ReportName = "" Then

                Dim oRSDynamicParameter As DynamicParameter = DynamicParameter.GetDynamicParameterByReportIDAndParameterName(DocID, p.Name)
                If Not oRSDynamicParameter Is Nothing Then
                    Dim sql As String = ""
                    sql = oRSDynamicParameter.LookupSQL

                    ' Longer tokens are replaced first because "@UserID" is a prefix of
                    ' "@UserID2" to "@UserID5". Replacing it earlier would turn "@UserID5"
                    ' into the login followed by "5".
                    sql = sql.Replace("@UserID5", EscapeSqlLiteral(oUser.UserID5))
                    sql = sql.Replace("@UserID4", EscapeSqlLiteral(oUser.UserID4))
                    sql = sql.Replace("@UserID3", EscapeSqlLiteral(oUser.UserID3))
                    sql = sql.Replace("@UserID2", EscapeSqlLiteral(oUser.UserID2))
                    sql = sql.Replace("@UserID", EscapeSqlLiteral(oUser.UserLogin))

                    oRSDynamicParameter.LookupSQL = sql

                    Dim ds As DataSet

                    ' Any ProviderType other than exactly "OLEDB" goes through ODBC.
                    If oRSDynamicParameter.ProviderType = "OLEDB" Then
                        'For OLEDB
                        ds = FenreNix.GeneralSQL.GetDataSetOleDb(oRSDynamicParameter.ConnectString, oRSDynamicParameter.LookupSQL)
                    Else
                        'For ODBC
                        ds = FenreNix.GeneralSQL.GetDataSetODBC(oRSDynamicParameter.ConnectString, oRSDynamicParameter.LookupSQL)
                    End If

                    ' The defaults are emptied before refilling, so the pick list holds only
                    ' this user's lookup rows. If the lookup returns no DataSet, the emptied
                    ' list is still applied below.
                    Dim pdfValue As ParameterValues = p.DefaultValues
                    pdfValue.Clear()

                    If Common.Utilities.IsTraceLogOn() Then
                        Dim oLog As New Common.Log("", "", "")

                        oLog.WriteComment("CrystalReportParameter.vb_FillRSDynamicParameters - Loading the parameters from the DataReader")

                        oLog.Close()
                    End If

                    If Not ds Is Nothing Then
                        Dim dt As DataTable = ds.Tables(0)

                        For Each dr As DataRow In dt.Rows
                            Dim dpv As New ParameterDiscreteValue()
                            ' The lookup SQL must return columns named ValueColumn and
                            ' DescriptionColumn, and only the first table is read.
                            dpv.Value = dr("ValueColumn").ToString
                            dpv.Description = dr("DescriptionColumn").ToString

                            ' Duplicate rows are added only once.
                            If Not pdfValue.Contains(dpv) Then
                                pdfValue.Add(dpv)
                            End If
                        Next
                    End If

                    If Common.Utilities.IsTraceLogOn() Then
                        Dim oLog As New Common.Log("", "", "")

                        oLog.WriteComment("CrystalReportParameter.vb_FillRSDynamicParameters - Applying Parameters Values to Parameter - Start ")

                        oLog.Close()
                    End If

                    p.ApplyDefaultValues(pdfValue)

                    If Common.Utilities.IsTraceLogOn() Then
                        Dim oLog As New Common.Log("", "", "")

                        oLog.WriteComment("CrystalReportParameter.vb_FillRSDynamicParameters - Applying Parameters Values to Parameter - Complete ")

                        oLog.Close()
                    End If
                End If 'If Not oRSDynamicParameter Is Nothing
            End If

        Next
    End Sub

    Private Shared Function EscapeSqlLiteral(ByVal value As String) As String
        ' Quotes are doubled so a value can sit inside a single-quoted literal in the lookup
        ' SQL. Nothing is returned as is, and String.Replace then removes the token.
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function

End Class
