// Stand-in for the Crystal Reports export engine: writes the report (title, parameter values, selection formula, filtered rows) as PDF, CSV, SpreadsheetML, text, RTF, XML or a copy of the .rpt.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using CrystalDecisions.Shared;

namespace CrystalDecisions.CrystalReports.Engine
{
    /// <summary>What an export shows: computed from the report when the export runs.</summary>
    internal sealed class ReportContent
    {
        internal sealed class Part
        {
            public string Name = "", Formula = "";
            public List<string> Columns = new List<string>();
            public List<object[]> Rows = new List<object[]>();
        }

        public string Title;
        public List<KeyValuePair<string, string>> Parameters = new List<KeyValuePair<string, string>>();
        public Part Main;
        public List<Part> Subreports = new List<Part>();

        internal static ReportContent From(ReportDocument doc)
        {
            var c = new ReportContent
            {
                Title = doc.SummaryInfo.ReportTitle.Length > 0 ? doc.SummaryInfo.ReportTitle
                        : Path.GetFileNameWithoutExtension(doc.FilePath ?? "Report"),
                Main = PartOf(doc)
            };
            foreach (var p in doc.DataDefinition.ParameterFields.Where(p => !p.IsLinked))
                c.Parameters.Add(new KeyValuePair<string, string>(
                    p.ReportName.Length > 0 ? p.ReportName + ": " + p.Name : p.Name, ValuesText(p.CurrentValues)));
            foreach (var s in doc.Subreports) c.Subreports.Add(PartOf(s));
            return c;
        }

        private static Part PartOf(ReportDocument doc)
        {
            var part = new Part { Name = doc.OwnName, Formula = doc.RecordSelectionFormula };
            var keys = new List<string>();
            foreach (var t in doc.Database.Tables)
                foreach (var f in t.Fields) { keys.Add(t.Name + "." + f.Name); part.Columns.Add(f.Name); }
            foreach (var row in doc.ReadRows())
                part.Rows.Add(keys.Select(k => row[k]).ToArray());
            return part;
        }

        internal static string ValuesText(ParameterValues values)
        {
            if (values.IsNoValue) return "(no value)";
            if (values.Count == 0) return "(none)";
            return string.Join(", ", values.Select(v =>
            {
                var r = v as ParameterRangeValue;
                if (r == null) return Format(((ParameterDiscreteValue)v).Value);
                return (r.LowerBoundType == RangeBoundType.BoundExclusive ? "(" : "[") + Format(r.StartValue) + " .. " +
                       Format(r.EndValue) + (r.UpperBoundType == RangeBoundType.BoundExclusive ? ")" : "]");
            }));
        }

        internal static string Format(object v)
        {
            if (v == null) return "";
            if (v is DateTime)
            {
                var d = (DateTime)v;
                return d.TimeOfDay == TimeSpan.Zero ? d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                                                    : d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
            }
            return Convert.ToString(v, CultureInfo.InvariantCulture);
        }

        /// <summary>The heading lines: title, parameters, selection formula.</summary>
        internal List<string> Heading()
        {
            var lines = new List<string> { Title };
            if (Parameters.Count > 0)
            {
                lines.Add("Parameters:");
                lines.AddRange(Parameters.Select(p => "  " + p.Key + " = " + p.Value));
            }
            lines.Add("Selection formula: " + (Main.Formula.Length > 0 ? Main.Formula : "(none)"));
            return lines;
        }
    }

    internal static class ReportOutput
    {
        /// <summary>
        /// Export here writes a plain listing (title, parameters, selection formula, then one row
        /// per record of every table field) instead of rendering the report's sections, groups,
        /// formulas and layout as Crystal Reports does.
        /// </summary>
        internal static void Write(ReportDocument doc, ExportFormatType format, string fileName, object options)
        {
            if (string.IsNullOrEmpty(fileName)) throw new ArgumentException("No export file name given.");
            if (format == ExportFormatType.CrystalReport)
            {
                var root = doc; while (root.Parent != null) root = root.Parent;
                root.CheckLoaded();
                File.WriteAllBytes(fileName, root.FileBytes);
                return;
            }
            var c = ReportContent.From(doc);
            switch (format)
            {
                case ExportFormatType.PortableDocFormat: Pdf(c, fileName, options as PdfFormatOptions); break;
                case ExportFormatType.CharacterSeparatedValues: Csv(c, fileName, options as CharacterSeparatedValuesFormatOptions); break;
                // Excel and ExcelRecord both give SpreadsheetML XML text here. Only Excel adds the
                // heading and the subreports. Crystal Reports writes binary .xls files for these
                // formats.
                case ExportFormatType.Excel: Spreadsheet(c, fileName, true); break;
                case ExportFormatType.ExcelRecord:
                // Crystal Reports writes an .xlsx workbook for ExcelWorkbook. This stub writes the
                // same SpreadsheetML as ExcelRecord: main-report rows only, with no heading or
                // subreports.
                case ExportFormatType.ExcelWorkbook: Spreadsheet(c, fileName, false); break;
                case ExportFormatType.Text: File.WriteAllText(fileName, Text(c)); break;
                case ExportFormatType.TabSeperatedText: File.WriteAllText(fileName, Tabbed(c)); break;
                // WordForWindows gives ASCII RTF text here, while Crystal Reports writes a Word
                // document. The options argument is not passed on for these three formats, so a
                // page range has no effect on them here, unlike Crystal Reports, whose RTF and
                // Word exports honour their page-range options.
                case ExportFormatType.WordForWindows:
                case ExportFormatType.RichText:
                case ExportFormatType.EditableRTF: File.WriteAllText(fileName, Rtf(c), Encoding.ASCII); break;
                case ExportFormatType.Xml: Xml(c, fileName); break;
                default: throw new NotSupportedException("Export format " + format + " is not supported.");
            }
        }

        internal static string BuildText(ReportDocument doc) { return Text(ReportContent.From(doc)); }

        // ------------------------------------------------------------ text, tab, csv

        private static string Text(ReportContent c)
        {
            var sb = new StringBuilder();
            var head = c.Heading();
            sb.AppendLine(head[0]).AppendLine(new string('=', head[0].Length));
            foreach (var l in head.Skip(1)) sb.AppendLine(l);
            foreach (var part in new[] { c.Main }.Concat(c.Subreports))
            {
                sb.AppendLine();
                if (part != c.Main) sb.AppendLine("Subreport " + part.Name + (part.Formula.Length > 0 ? " (selection formula: " + part.Formula + ")" : ""));
                var widths = part.Columns.Select((h, i) => Math.Min(30, Math.Max(h.Length,
                    part.Rows.Select(r => ReportContent.Format(r[i]).Length).DefaultIfEmpty(0).Max()))).ToArray();
                Func<IEnumerable<string>, string> line = cells => string.Join("  ", cells.Select((s, i) =>
                    (s.Length > widths[i] ? s.Substring(0, widths[i]) : s).PadRight(widths[i]))).TrimEnd();
                sb.AppendLine(line(part.Columns));
                foreach (var r in part.Rows) sb.AppendLine(line(r.Select(ReportContent.Format)));
                sb.AppendLine(part.Rows.Count + " record(s)");
            }
            return sb.ToString();
        }

        private static string Tabbed(ReportContent c)
        {
            var sb = new StringBuilder();
            foreach (var l in c.Heading()) sb.AppendLine(l.Trim());
            foreach (var part in new[] { c.Main }.Concat(c.Subreports))
            {
                sb.AppendLine();
                if (part != c.Main) sb.AppendLine("Subreport " + part.Name);
                sb.AppendLine(string.Join("\t", part.Columns));
                foreach (var r in part.Rows) sb.AppendLine(string.Join("\t", r.Select(v => ReportContent.Format(v).Replace('\t', ' '))));
            }
            return sb.ToString();
        }

        /// <summary>
        /// Only Delimiter, SeparatorText and ReportSectionsOption are read here, and only the main
        /// report's rows are written. The other settings of CharacterSeparatedValuesFormatOptions,
        /// which shape the output in Crystal Reports, have no effect.
        /// </summary>
        private static void Csv(ReportContent c, string fileName, CharacterSeparatedValuesFormatOptions o)
        {
            o = o ?? new CharacterSeparatedValuesFormatOptions();
            string q = o.Delimiter ?? "", sep = o.SeparatorText ?? ",";
            Func<IEnumerable<string>, string> line = cells => string.Join(sep, cells.Select(s =>
                q.Length > 0 ? q + s.Replace(q, q + q) + q : s));
            var sb = new StringBuilder();
            if (o.ReportSectionsOption != CsvExportSectionsOption.DoNotExport)
                foreach (var l in c.Heading()) sb.AppendLine(line(new[] { l.Trim() }));
            sb.AppendLine(line(c.Main.Columns));
            foreach (var r in c.Main.Rows) sb.AppendLine(line(r.Select(ReportContent.Format)));
            File.WriteAllText(fileName, sb.ToString());
        }

        // ------------------------------------------------------------ SpreadsheetML (Excel 2003 XML)

        private static void Spreadsheet(ReportContent c, string fileName, bool withHeading)
        {
            const string ns = "urn:schemas-microsoft-com:office:spreadsheet";
            using (var w = XmlWriter.Create(fileName, new XmlWriterSettings { Indent = true }))
            {
                w.WriteStartDocument();
                w.WriteProcessingInstruction("mso-application", "progid=\"Excel.Sheet\"");
                w.WriteStartElement("Workbook", ns);
                w.WriteAttributeString("xmlns", "ss", null, ns);
                w.WriteStartElement("Worksheet", ns);
                w.WriteAttributeString("Name", ns, "Report");
                w.WriteStartElement("Table", ns);
                Action<IEnumerable<object>> row = cells =>
                {
                    w.WriteStartElement("Row", ns);
                    foreach (var v in cells)
                    {
                        w.WriteStartElement("Cell", ns);
                        w.WriteStartElement("Data", ns);
                        bool number = v is double;
                        w.WriteAttributeString("Type", ns, number ? "Number" : "String");
                        w.WriteString(ReportContent.Format(v));
                        w.WriteEndElement(); w.WriteEndElement();
                    }
                    w.WriteEndElement();
                };
                if (withHeading) { foreach (var l in c.Heading()) row(new object[] { l.Trim() }); row(new object[0]); }
                row(c.Main.Columns);
                foreach (var r in c.Main.Rows) row(r);
                if (withHeading)
                    foreach (var s in c.Subreports)
                    {
                        row(new object[0]); row(new object[] { "Subreport " + s.Name }); row(s.Columns);
                        foreach (var r in s.Rows) row(r);
                    }
                w.WriteEndDocument();
            }
        }

        // ------------------------------------------------------------ RTF and XML

        private static string Rtf(ReportContent c)
        {
            var sb = new StringBuilder(@"{\rtf1\ansi\deff0{\fonttbl{\f0\fswiss Helvetica;}}\f0\fs20" + "\n");
            var head = c.Heading();
            sb.Append(@"{\b\fs32 ").Append(RtfText(head[0])).Append(@"}\par" + "\n");
            foreach (var l in head.Skip(1)) sb.Append(RtfText(l)).Append(@"\par" + "\n");
            foreach (var part in new[] { c.Main }.Concat(c.Subreports))
            {
                sb.Append(@"\par" + "\n");
                if (part != c.Main) sb.Append(@"{\b Subreport ").Append(RtfText(part.Name)).Append(@"}\par" + "\n");
                sb.Append(@"{\b ").Append(string.Join(@"\tab ", part.Columns.Select(RtfText))).Append(@"}\par" + "\n");
                foreach (var r in part.Rows)
                    sb.Append(string.Join(@"\tab ", r.Select(v => RtfText(ReportContent.Format(v))))).Append(@"\par" + "\n");
            }
            return sb.Append("}\n").ToString();
        }

        private static string RtfText(string s)
        {
            var sb = new StringBuilder();
            foreach (char ch in s)
            {
                if (ch == '\\' || ch == '{' || ch == '}') sb.Append('\\').Append(ch);
                else if (ch < 128 && ch >= 32) sb.Append(ch);
                else if (ch < 32) sb.Append(' ');
                else sb.Append(@"\u").Append((int)(short)ch).Append('?');
            }
            return sb.ToString();
        }

        private static void Xml(ReportContent c, string fileName)
        {
            using (var w = XmlWriter.Create(fileName, new XmlWriterSettings { Indent = true }))
            {
                w.WriteStartElement("Report");
                w.WriteAttributeString("Title", c.Title);
                w.WriteStartElement("Parameters");
                foreach (var p in c.Parameters)
                {
                    w.WriteStartElement("Parameter"); w.WriteAttributeString("Name", p.Key);
                    w.WriteAttributeString("Values", p.Value); w.WriteEndElement();
                }
                w.WriteEndElement();
                foreach (var part in new[] { c.Main }.Concat(c.Subreports))
                {
                    if (part != c.Main) { w.WriteStartElement("Subreport"); w.WriteAttributeString("Name", part.Name); }
                    w.WriteElementString("SelectionFormula", part.Formula);
                    w.WriteStartElement("Rows");
                    foreach (var r in part.Rows)
                    {
                        w.WriteStartElement("Row");
                        for (int i = 0; i < r.Length; i++)
                        {
                            w.WriteStartElement("Field"); w.WriteAttributeString("Name", part.Columns[i]);
                            w.WriteString(ReportContent.Format(r[i])); w.WriteEndElement();
                        }
                        w.WriteEndElement();
                    }
                    w.WriteEndElement();
                    if (part != c.Main) w.WriteEndElement();
                }
                w.WriteEndElement();
            }
        }

        // ------------------------------------------------------------ PDF

        private struct PdfLine { public float X; public string Text; public bool Bold; public float Size; public bool NewLine; }

        /// <summary>
        /// A plain PDF 1.4 written by hand: A4 pages, the standard Type1 fonts Helvetica and
        /// Helvetica-Bold (WinAnsiEncoding), one uncompressed content stream per page, a classic
        /// xref table with byte offsets.
        /// </summary>
        private static void Pdf(ReportContent c, string fileName, PdfFormatOptions options)
        {
            // The pages here are text runs in Helvetica on A4, with no lines, boxes, images or
            // designed layout, and characters outside Latin-1 become '?'. Crystal Reports renders
            // the designed report pages with their own fonts and graphics.
            const float width = 595, height = 842, margin = 50;
            // Lay out: each entry is a text run; NewLine starts a new line (line height from its size).
            var runs = new List<PdfLine>();
            Action<string, bool, float> text = (s, bold, size) => runs.Add(new PdfLine { X = margin, Text = s, Bold = bold, Size = size, NewLine = true });
            var head = c.Heading();
            text(head[0], true, 16);
            foreach (var l in head.Skip(1))
                for (int i = 0; i < l.Length || i == 0; i += 95) text(l.Substring(i, Math.Min(95, l.Length - i)), false, 10);
            foreach (var part in new[] { c.Main }.Concat(c.Subreports))
            {
                text("", false, 10);
                if (part != c.Main) text("Subreport " + part.Name, true, 12);
                int n = Math.Max(1, part.Columns.Count);
                float colWidth = (width - 2 * margin) / n;
                int maxChars = Math.Max(3, (int)(colWidth / 5.2f) - 1);     // ~0.52 em per char at 10pt
                Action<IList<string>, bool> row = (cells, bold) =>
                {
                    for (int i = 0; i < cells.Count; i++)
                    {
                        string s = cells[i].Length > maxChars ? cells[i].Substring(0, maxChars - 1) + "~" : cells[i];
                        runs.Add(new PdfLine { X = margin + i * colWidth, Text = s, Bold = bold, Size = 10, NewLine = i == 0 });
                    }
                    if (cells.Count == 0) text("", false, 10);
                };
                row(part.Columns, true);
                foreach (var r in part.Rows) row(r.Select(ReportContent.Format).ToList(), false);
                text(part.Rows.Count + " record(s)", false, 9);
            }

            // Paginate.
            var pages = new List<StringBuilder>();
            StringBuilder page = null;
            float y = 0;
            foreach (var run in runs)
            {
                if (run.NewLine)
                {
                    float step = run.Size * 1.4f;
                    if (page == null || y - step < margin) { page = new StringBuilder(); pages.Add(page); y = height - margin; }
                    y -= step;
                }
                if (run.Text.Length == 0) continue;
                page.Append("BT /").Append(run.Bold ? "F2 " : "F1 ").Append(Num(run.Size)).Append(" Tf ")
                    .Append(Num(run.X)).Append(' ').Append(Num(y)).Append(" Td (").Append(PdfEscape(run.Text)).Append(") Tj ET\n");
            }
            // The page range here counts pages of this text listing, so page numbers need not
            // match the pages Crystal Reports would render for the same report.
            if (options != null && options.UsePageRange)
            {
                int first = Math.Max(1, options.FirstPageNumber), last = options.LastPageNumber <= 0 ? pages.Count : options.LastPageNumber;
                pages = pages.Where((p, i) => i + 1 >= first && i + 1 <= last).ToList();
            }
            if (pages.Count == 0) pages.Add(new StringBuilder());

            // Objects: 1 catalog, 2 pages, 3 F1, 4 F2, 5 info, then page/content pairs.
            var objects = new List<string>
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [" + string.Join(" ", pages.Select((p, i) => (6 + 2 * i) + " 0 R")) + "] /Count " + pages.Count + " >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica-Bold /Encoding /WinAnsiEncoding >>",
                "<< /Title (" + PdfEscape(c.Title) + ") /Producer (CrystalDecisions stand-in) >>",
            };
            for (int i = 0; i < pages.Count; i++)
            {
                string content = pages[i].ToString();
                objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " + Num(width) + " " + Num(height) + "] " +
                            "/Resources << /Font << /F1 3 0 R /F2 4 0 R >> >> /Contents " + (7 + 2 * i) + " 0 R >>");
                objects.Add("<< /Length " + Latin1(content).Length + " >>\nstream\n" + content + "endstream");
            }

            using (var ms = new MemoryStream())
            {
                Action<string> put = s => { var b = Latin1(s); ms.Write(b, 0, b.Length); };
                put("%PDF-1.4\n%\u00e2\u00e3\u00cf\u00d3\n");
                var offsets = new List<long>();
                for (int i = 0; i < objects.Count; i++)
                {
                    offsets.Add(ms.Position);
                    put((i + 1) + " 0 obj\n" + objects[i] + "\nendobj\n");
                }
                long xref = ms.Position;
                var sb = new StringBuilder("xref\n0 " + (objects.Count + 1) + "\n0000000000 65535 f \n");
                foreach (var o in offsets) sb.Append(o.ToString("D10", CultureInfo.InvariantCulture)).Append(" 00000 n \n");
                sb.Append("trailer\n<< /Size ").Append(objects.Count + 1).Append(" /Root 1 0 R /Info 5 0 R >>\nstartxref\n")
                  .Append(xref).Append("\n%%EOF");
                put(sb.ToString());
                File.WriteAllBytes(fileName, ms.ToArray());
            }
        }

        private static string Num(float f) { return f.ToString("0.##", CultureInfo.InvariantCulture); }

        private static string PdfEscape(string s)
        {
            var sb = new StringBuilder();
            foreach (char ch in s)
            {
                if (ch == '\\' || ch == '(' || ch == ')') sb.Append('\\').Append(ch);
                else if (ch < 32) sb.Append(' ');
                else if (ch < 127 || (ch >= 160 && ch <= 255)) sb.Append(ch);
                else sb.Append('?');
            }
            return sb.ToString();
        }

        /// <summary>One byte per char (chars above 255 were already replaced by PdfEscape).</summary>
        private static byte[] Latin1(string s)
        {
            var b = new byte[s.Length];
            for (int i = 0; i < s.Length; i++) b[i] = s[i] < 256 ? (byte)s[i] : (byte)'?';
            return b;
        }
    }
}
