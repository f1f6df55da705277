' Collects one row per merged output file in a single table named MergedOutput, held in a DataSet
' of the same name. Each row has the report and job IDs, the file name and the email address.
' AddRow appends rows, and the view created in New stays bound to that table, so later rows appear
' through MergedOutputDataView without rebuilding it.
Imports System.Data
Public Class MergedOutputDataset

    Private _DataSet As DataSet
    Public ReadOnly Property MergedOutputDS As DataSet
        Get
            Return _DataSet
        End Get
    End Property

    Private _mergedOutputTable As DataTable
    Private _mergedOutputDataView As DataView
    Public ReadOnly Property MergedOutputDataView As DataView
        Get
            Return _mergedOutputDataView
        End Get
    End Property

    Public Sub New()
        _DataSet = New DataSet("MergedOutput")
        _mergedOutputTable = _DataSet.Tables.Add("MergedOutput")
        _mergedOutputTable.Columns.Add("ReportID", Type.GetType("System.Int32"))
        _mergedOutputTable.Columns.Add("JobID", Type.GetType("System.Int32"))
        _mergedOutputTable.Columns.Add("Filename", Type.GetType("System.String"))
        _mergedOutputTable.Columns.Add("Email", Type.GetType("System.String"))
        _mergedOutputDataView = New DataView(_DataSet.Tables("MergedOutput"))
    End Sub

    Public Sub AddRow(reportID As Integer, jobID As Integer, filename As String, email As String)
        ' NewRow only creates a detached row with the table's schema; the row joins the table and
        ' the view at Rows.Add.
        Dim row As DataRow = _DataSet.Tables("MergedOutput").NewRow
        row("ReportID") = reportID
        row("JobID") = jobID
        row("Filename") = filename
        row("Email") = email
        _mergedOutputTable.Rows.Add(row)
    End Sub

End Class
