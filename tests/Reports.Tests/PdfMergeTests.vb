Imports System.IO
Imports CrystalDecisions.Shared
Imports PdfSharp.Pdf.IO

Public Class PdfMergeTests

    ''' <summary>
    ''' Exports a report with rowCount North rows, with amounts 1 to rowCount, to a PDF and returns
    ''' its path.
    ''' </summary>
    Private Shared Function ExportPdf(ByVal name As String, ByVal rowCount As Integer) As String
        Dim rows As New List(Of String)
        For i As Integer = 1 To rowCount
            rows.Add("North:" & i)
        Next
        Dim file As String = Path.Combine(Rpt.Folder, name & ".pdf")
        Rpt.Open(name, "<report title=""" & name & """>" & Rpt.OrdersTable("", rows.ToArray()) & "</report>").ExportToDisk(ExportFormatType.PortableDocFormat, file)
        Return file
    End Function

    Private Shared Function PageCount(ByVal file As String) As Integer
        Return PdfReader.Open(file, PdfDocumentOpenMode.Import).PageCount
    End Function

    <Fact>
    Public Sub TwoExportsMergeIntoOneFileWithAllTheirPages()
        Dim longReport As String = ExportPdf("merge_long", 80)
        Dim shortReport As String = ExportPdf("merge_short", 3)
        Dim output As String = Path.Combine(Rpt.Folder, "merged.pdf")

        ' The empty entry between the two paths is skipped, so the output holds the pages of the
        ' two real files.
        Dorveno.PDFMerge.MergeOutput(New ArrayList From {longReport, "", shortReport}, output)

        ' 80 rows fill two pages, so the merge is checked with a multi-page input.
        Assert.Equal(2, PageCount(longReport))
        Assert.Equal(PageCount(longReport) + PageCount(shortReport), PageCount(output))
    End Sub

    <Fact>
    Public Sub NoInputPagesWriteNoFile()
        Dim output As String = Path.Combine(Rpt.Folder, "merged_none.pdf")
        ' With only an empty string and Nothing, there are no pages to merge, so no output file is
        ' written.
        Dorveno.PDFMerge.MergeOutput(New ArrayList From {"", Nothing}, output)
        Assert.False(File.Exists(output))
    End Sub

End Class
