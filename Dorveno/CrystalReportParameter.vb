' Sets Crystal Reports parameter values from plain strings, and rebuilds the pick lists of dynamic
' parameters from a lookup query. EnterParametersFromArray walks the main report's parameter
' definitions in order and pairs each one with the next string in the array. It sends
' semicolon-separated strings to SetParameterDiscreteWithReport or SetParameterRangeWithReport,
' and each of these builds a full ParameterValues collection and applies it in a single call.
' FillRSDynamicParameters stands apart from that path. For each main-report parameter that has a
' stored DynamicParameter, it puts the user's identifiers into the lookup SQL, reads value and
' description rows, and replaces the parameter's default values with them.
Option Explicit On 

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports FenreNix

Public Class CrystalReportParameter

    ''' <summary>
    ''' Params is positional: the n-th parameter with an empty ReportName takes Params(n).
    ''' Parameters with a non-empty ReportName, which belong to subreports, are skipped and use no
    ''' entry. Params needs at least as many entries as there are main-report parameters, or
    ''' Params(currPos) throws.
    ''' </summary>
    Sub EnterParametersFromArray(ByVal oCrystalReport As ReportDocument, ByVal Params() As String)
        Dim currPos As Integer = 0
        Dim paramCount As Integer = oCrystalReport.ParameterFields.Count

        ' loop through the parameters and fill them 
        For Each currParam As ParameterFieldDefinition In oCrystalReport.DataDefinition.ParameterFields
            If currParam.ReportName = "" Then
                Dim tempParam() As Object = Nothing
                Dim paramVal As String = Params(currPos)
                Dim paramName As String = currParam.ParameterFieldName

                If currParam.ReportName = "" Then
                    Select Case currParam.DiscreteOrRangeKind
                        Case CrystalDecisions.Shared.DiscreteOrRangeKind.DiscreteValue
                            ' The test is IndexOf > 0, so a semicolon in the first position does
                            ' not make a list. For example, "A;B;C" is applied as three discrete
                            ' values A, B and C, while "A" or ";A" is set directly as one value.
                            If paramVal.IndexOf(";") > 0 Then
                                tempParam = paramVal.Split(Convert.ToChar(";"))
                                SetParameterDiscreteWithReport(oCrystalReport, paramName, tempParam, "")
                            Else
                                oCrystalReport.SetParameterValue(paramName, paramVal)
                            End If

                        ' A range string is only used when it holds a semicolon after its first
                        ' character. For example, "1~10;20~30" gives two inclusive ranges, 1 to 10
                        ' and 20 to 30. A lone "1~10" leaves tempParam as Nothing, and the
                        ' parameter is then not set.
                        Case CrystalDecisions.Shared.DiscreteOrRangeKind.RangeValue
                            If paramVal.IndexOf(";") > 0 Then
                                tempParam = paramVal.Split(Convert.ToChar(";"))
                            End If
                            If Not tempParam Is Nothing Then
                                If paramName.Length > 0 Then
                                    SetParameterRangeWithReport(oCrystalReport, paramName, tempParam, RangeBoundType.BoundInclusive, RangeBoundType.BoundInclusive, "")
                                End If
                            End If


                        ' Parameters of this kind get no value, but they still use up their Params
                        ' entry because currPos advances below.
                        Case CrystalDecisions.Shared.DiscreteOrRangeKind.DiscreteAndRangeValue
                    End Select
                    currPos += 1
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the raw Value of a discrete value without converting it.
    ''' </summary>
    Public Shared Function GetParameterDiscreteValue(ByVal oParameterValue As CrystalDecisions.Shared.ParameterDiscreteValue) As Object
        Return oParameterValue.Value
    End Function

    ''' <summary>
    ''' When SubreportName is non-empty, the parameter is looked up inside that subreport; otherwise
    ''' it is looked up in the main report. An empty ParameterName or a Nothing array does nothing.
    ''' Every element is applied as one discrete value, replacing the field's current values in one
    ''' ApplyCurrentValues call.
    ''' </summary>
    Public Shared Sub SetParameterDiscreteWithReport(ByVal oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument, _
                                          ByVal ParameterName As String, _
                                          ByVal Values() As Object, _
                                          Optional ByVal SubreportName As String = "")

        Dim oParameterField As CrystalDecisions.CrystalReports.Engine.ParameterFieldDefinition
        Dim oCurrentValues As New CrystalDecisions.Shared.ParameterValues

        'get the parameter field object, which is unique
        'either from the report or from the subreport
        If Not (ParameterName.Length = 0 Or Values Is Nothing) Then


            If SubreportName.Length > 0 Then
                oParameterField = oReport.DataDefinition.ParameterFields(ParameterName, SubreportName)
            Else
                oParameterField = oReport.DataDefinition.ParameterFields(ParameterName)
            End If
            'Iterate through array of parameters assigned to the discrete parameter
            For i As Integer = 0 To Values.Length - 1
                Dim oParameterDVal As New CrystalDecisions.Shared.ParameterDiscreteValue
                ''check that parameter is not null
                'And create the parameter value for the parameter field accordingly
                If Values(i).ToString = "SPNull" Then
                    oParameterDVal.Value = Nothing
                Else
                    oParameterDVal.Value = Values(i)
                End If

                ' and add it to the collection of values.
                oCurrentValues.Add(oParameterDVal)
            Next i
            ' Now, reapply values.
            oParameterField.ApplyCurrentValues(oCurrentValues)
        End If
    End Sub

    ''' <summary>
    ''' Each RangeValues element must read "start~end". The two parts are passed as strings to
    ''' become the start and end of the range, and every range gets the same bound types. An element
    ''' without a "~" makes strVals(1) throw. Text after a second "~" is ignored.
    ''' </summary>
    Public Shared Sub SetParameterRangeWithReport(ByRef oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument, _
                                           ByVal ParameterName As String, _
                                           ByVal RangeValues() As Object, _
                                           ByVal LowerBoundType As CrystalDecisions.Shared.RangeBoundType, _
                                           ByVal UpperBoundType As CrystalDecisions.Shared.RangeBoundType, _
                                           ByVal SubreportName As String)

        If Not (ParameterName.Length = 0 Or RangeValues Is Nothing) Then


            'Iterates through the array of parameters assigned to the range value 
            Dim oParameterRangeValue As CrystalDecisions.Shared.ParameterRangeValue
            Dim oCurrentValues As New CrystalDecisions.Shared.ParameterValues
            For i As Integer = 0 To RangeValues.Length - 1
                ' One value for each range
                Dim strVals() As String = RangeValues(i).ToString.Split(Convert.ToChar("~"))
                Dim objLower As Object = strVals(0)
                Dim objUpper As Object = strVals(1)
                'get value from array and assign to the value range
                oParameterRangeValue = New CrystalDecisions.Shared.ParameterRangeValue
                oParameterRangeValue.StartValue = objLower
                oParameterRangeValue.EndValue = objUpper
                oParameterRangeValue.LowerBoundType = LowerBoundType
                oParameterRangeValue.UpperBoundType = UpperBoundType
                oCurrentValues.Add(oParameterRangeValue)
            Next i
            ' All ranges are collected first and applied in one call, so every range is kept.
            If SubreportName.Length > 0 Then
                oReport.DataDefinition.ParameterFields.Item(ParameterName, SubreportName).ApplyCurrentValues(oCurrentValues)
            Else
                oReport.DataDefinition.ParameterFields.Item(ParameterName).ApplyCurrentValues(oCurrentValues)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only parameters with a DynamicParameter registered for this DocID and parameter name are
    ''' changed. Their default list is cleared and refilled from the lookup query. All other
    ''' parameters keep their defaults untouched.
    ''' </summary>
    Shared Sub FillRSDynamicParameters(ByVal DocID As Integer, ByRef crystalReportDocument As ReportDocument, ByVal oUser As User)

        ' Now see if there are any dynamic parameters and update defaults fo them
        Dim oParameter As ParameterFieldDefinition
        For Each oParameter In crystalReportDocument.DataDefinition.ParameterFields
            If oParameter.ReportName = "" Then

                ' Now update the parameter with the correct Default parameters
                Dim oDynParam As FenreNix.DynamicParameter = FenreNix.DynamicParameter.GetDynamicParameterByReportIDAndParameterName(DocID, oParameter.Name)

                If oDynParam Is Nothing Then Continue For


                Dim SQL As String = ""

                SQL = oDynParam.LookupSQL
                ' The longer placeholders are replaced first because "@UserID" is a prefix of
                ' "@UserID2" to "@UserID5". If @UserID went first, "@UserID5" would become the
                ' login followed by "5". Single quotes are doubled so the values can sit inside
                ' SQL string literals; for example, O'Neil becomes O''Neil.
                SQL = SQL.Replace("@UserID5", Replace(oUser.UserID5, "'", "''"))
                SQL = SQL.Replace("@UserID4", Replace(oUser.UserID4, "'", "''"))
                SQL = SQL.Replace("@UserID3", Replace(oUser.UserID3, "'", "''"))
                SQL = SQL.Replace("@UserID2", Replace(oUser.UserID2, "'", "''"))
                SQL = SQL.Replace("@UserID", Replace(oUser.UserLogin, "'", "''"))


                ' The substituted SQL is written back onto oDynParam, and the reader below uses
                ' that stored text.
                oDynParam.LookupSQL = SQL

                Dim oDTR As IDataReader
                ' OLEDB goes through OLE DB. Every other provider type goes through ODBC. Both
                ' helpers return Nothing when the connection or query fails.
                If oDynParam.ProviderType = "OLEDB" Then
                    oDTR = SQLHelper.GetDataReader(oDynParam.ConnectString, oDynParam.LookupSQL)
                Else
                    oDTR = SQLHelper.GetDataReaderODBC(oDynParam.ConnectString, oDynParam.LookupSQL)
                End If


                Dim oParamerVals As CrystalDecisions.Shared.ParameterValues = oParameter.DefaultValues
                ' The list is cleared before anything is read. If the reader is Nothing, the
                ' parameter is left with an empty default list once ApplyDefaultValues runs.
                oParamerVals.Clear()
                If RSCommon.IsTraceLogOn() Then
                    Dim oLog As New EVSATOLog
                    oLog.WriteComment("CrystalReportParameter.vb_FillRSDynamicParameters - Loading the parameters from the DataReader")
                    oLog.Close()
                End If
                If Not oDTR Is Nothing Then
                    While oDTR.Read
                        Dim oPDV As New CrystalDecisions.Shared.ParameterDiscreteValue
                        ' The query must return columns named ValueColumn and DescriptionColumn.
                        ' Both are stored as strings.
                        oPDV.Value = oDTR("ValueColumn").ToString
                        oPDV.Description = oDTR("DescriptionColumn").ToString
                        ' A value that the collection reports as already present is not added a
                        ' second time.
                        If Not oParamerVals.Contains(oPDV) Then
                            oParamerVals.Add(oPDV)
                        End If
                    End While
                End If

                If RSCommon.IsTraceLogOn() Then
                    Dim oLog As New EVSATOLog
                    oLog.WriteComment("CrystalReportParameter.vb_FillRSDynamicParameters - Applying Parameters Values to Parameter - Start ")
                    oLog.Close()
                End If
                ' The list is applied only after all rows have been read, so one call sets the
                ' whole list.
                oParameter.ApplyDefaultValues(oParamerVals)

                If RSCommon.IsTraceLogOn() Then
                    Dim oLog As New EVSATOLog
                    oLog.WriteComment("CrystalReportParameter.vb_FillRSDynamicParameters - Applying Parameters Values to Parameter - Complete ")
                    oLog.Close()
                End If
                If Not oDTR Is Nothing Then
                    oDTR.Close()
                End If
            End If
        Next
    End Sub

End Class
