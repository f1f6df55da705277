' Concatenates PDF files into one with PdfSharp, copying every page of each input in list order,
' so inputs of 2 and 3 pages give a 5-page output.
Imports System.Collections

Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Public Class PDFMerge

    Public Shared Sub MergeOutput(ByVal pdfFiles As ArrayList, ByVal outputFileName As String)

        Dim outputDocument As New PdfDocument
        Dim totalPages As Integer = 0

        For Each pdfFile As String In pdfFiles
            ' Nothing and empty entries are skipped rather than opened.
            If pdfFile IsNot Nothing AndAlso pdfFile.Length > 0 Then
                Dim inputDocument As PdfDocument = PdfReader.Open(pdfFile, PdfDocumentOpenMode.Import)

                For idx As Integer = 0 To inputDocument.PageCount - 1
                    Dim page As PdfPage = inputDocument.Pages(idx)
                    outputDocument.AddPage(page)
                    totalPages += 1
                Next
            End If
        Next

        ' If no pages were collected, no output file is written.
        If totalPages > 0 Then
            outputDocument.Save(outputFileName)
        End If

    End Sub

End Class
