Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>Writes stand-in .rpt files (XML, see stubs/CrystalDecisions/RptLoader.cs) under BasePath and opens them.</summary>
Friend Module Rpt

    Friend ReadOnly Property Folder As String
        Get
            Dim dir As String = Path.Combine(Configuration.ConfigurationManager.AppSettings("BasePath"), "rpt")
            Directory.CreateDirectory(dir)
            Return dir
        End Get
    End Property

    Friend Function Write(ByVal name As String, ByVal xml As String) As String
        Dim file As String = Path.Combine(Folder, name & ".rpt")
        IO.File.WriteAllText(file, xml)
        Return file
    End Function

    Friend Function Open(ByVal name As String, ByVal xml As String) As ReportDocument
        Dim doc As New ReportDocument
        doc.Load(Write(name, xml))
        Return doc
    End Function

    ''' <summary>The table Orders (Region string, Amount number) with the given rows "Region:Amount".</summary>
    Friend Function OrdersTable(ByVal tableAttributes As String, ParamArray rows As String()) As String
        Dim sb As New Text.StringBuilder
        sb.Append("<table name=""Orders"" " & tableAttributes & "><field name=""Region""/><field name=""Amount"" type=""number""/></table><rows>")
        For Each r As String In rows
            Dim p As String() = r.Split(":"c)
            sb.Append("<row Orders.Region=""" & p(0) & """ Orders.Amount=""" & p(1) & """/>")
        Next
        Return sb.Append("</rows>").ToString
    End Function

    ''' <summary>The data lines of a CSV export (the header line left out).</summary>
    Friend Function CsvRows(ByVal doc As ReportDocument) As String()
        Dim file As String = Path.Combine(Folder, Guid.NewGuid.ToString("N") & ".csv")
        doc.ExportToDisk(ExportFormatType.CharacterSeparatedValues, file)
        Return IO.File.ReadAllLines(file).Skip(1).ToArray()
    End Function

End Module
