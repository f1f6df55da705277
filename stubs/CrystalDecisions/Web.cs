// Stand-in for CrystalDecisions.Web CrystalReportViewer: a web control that renders its report as plain HTML.
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;

namespace CrystalDecisions.Web
{
    public enum PrintMode { Pdf, ActiveX }

    /// <summary>
    /// Renders the ReportSource (a ReportDocument) as one HTML page: the title, the parameter values,
    /// the selection formula and the filtered rows as a table (subreports after it). Renders nothing
    /// without a ReportSource. If the records cannot be read (logon failed, missing parameter values)
    /// it renders that message instead. The toolbar and print settings are stored only: the stand-in
    /// has no toolbar. With EnableParameterPrompt, the main report's parameters that still lack values
    /// are asked for first (a range as two fields, several values separated by commas); the answers
    /// posted back are set on the report before it renders.
    /// </summary>
    public class CrystalReportViewer : WebControl
    {
        public CrystalReportViewer() : base(HtmlTextWriterTag.Div) { }

        public object ReportSource { get; set; }
        public int AllowedExportFormats { get; set; }
        public bool HasExportButton { get; set; } = true;
        public bool HasPrintButton { get; set; } = true;
        public bool HasRefreshButton { get; set; } = true;
        public bool HasSearchButton { get; set; } = true;
        public string HyperlinkTarget { get; set; } = "";
        public PrintMode PrintMode { get; set; }
        public bool EnableParameterPrompt { get; set; } = true;

        /// <summary>Re-reads the report: records are read fresh when the control renders.</summary>
        public void RefreshReport()
        {
            (ReportSource as ReportDocument)?.Refresh();
        }

        /// <summary>The whole report renders as one page, so the first page is the only one.</summary>
        public void ShowFirstPage() { }

        private static ParameterFieldDefinition[] Unanswered(ReportDocument doc)
        {
            return doc.DataDefinition.ParameterFields.Where(p => p.ReportName.Length == 0 && !p.IsLinked && !p.IsOptionalPrompt
                                                                 && p.CurrentValues.Count == 0 && !p.CurrentValues.IsNoValue).ToArray();
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            var doc = ReportSource as ReportDocument;
            if (doc == null || Page == null || Page.Request.Form[UniqueID + "$prompt"] == null) return;
            foreach (var p in Unanswered(doc))
            {
                string start = (Page.Request.Form[UniqueID + "$" + p.Name] ?? "").Trim();
                string end = (Page.Request.Form[UniqueID + "$" + p.Name + "$end"] ?? "").Trim();
                if (p.DiscreteOrRangeKind == DiscreteOrRangeKind.RangeValue)
                {
                    if (start.Length > 0 && end.Length > 0) doc.SetParameterValue(p.Name, new ParameterRangeValue { StartValue = start, EndValue = end });
                }
                else
                {
                    foreach (string value in p.EnableAllowMultipleValue ? start.Split(',') : new[] { start })
                        if (value.Trim().Length > 0) doc.SetParameterValue(p.Name, value.Trim());
                }
            }
        }

        private void RenderPrompt(HtmlTextWriter w, ParameterFieldDefinition[] parameters)
        {
            w.Write("<table class=\"crPrompt\">\n");
            foreach (var p in parameters)
            {
                string name = UniqueID + "$" + p.Name;
                string defaults = string.Join(", ", p.DefaultValues.OfType<ParameterDiscreteValue>().Select(v => Convert.ToString(v.Value)));
                w.Write("<tr><td>" + Enc(p.PromptText.Length > 0 ? p.PromptText : p.Name) + "</td><td><input type=\"text\" name=\"" + Enc(name) + "\" />");
                if (p.DiscreteOrRangeKind == DiscreteOrRangeKind.RangeValue) w.Write(" to <input type=\"text\" name=\"" + Enc(name + "$end") + "\" />");
                if (defaults.Length > 0) w.Write(" <span class=\"crDefaults\">(" + Enc(defaults) + ")</span>");
                w.Write("</td></tr>\n");
            }
            w.Write("</table>\n<input type=\"submit\" name=\"" + Enc(UniqueID + "$prompt") + "\" value=\"OK\" />\n");
        }

        protected override void Render(HtmlTextWriter writer)
        {
            if (ReportSource is ReportDocument) base.Render(writer);
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "CrystalReportViewer");
            base.AddAttributesToRender(writer);
        }

        protected override void RenderContents(HtmlTextWriter w)
        {
            var doc = (ReportDocument)ReportSource;
            var unanswered = EnableParameterPrompt ? Unanswered(doc) : new ParameterFieldDefinition[0];
            if (unanswered.Length > 0)
            {
                RenderPrompt(w, unanswered);
                return;
            }
            ReportContent c;
            try { c = ReportContent.From(doc); }
            catch (Exception ex)
            {
                w.Write("<p class=\"crError\">" + Enc(ex.Message) + "</p>");
                return;
            }
            w.Write("<h2>" + Enc(c.Title) + "</h2>\n");
            if (c.Parameters.Count > 0)
            {
                w.Write("<table class=\"crParameters\"><tr><th>Parameter</th><th>Value</th></tr>\n");
                foreach (var p in c.Parameters) w.Write("<tr><td>" + Enc(p.Key) + "</td><td>" + Enc(p.Value) + "</td></tr>\n");
                w.Write("</table>\n");
            }
            foreach (var part in new[] { c.Main }.Concat(c.Subreports))
            {
                if (part != c.Main) w.Write("<h3>Subreport " + Enc(part.Name) + "</h3>\n");
                if (part.Formula.Length > 0) w.Write("<p class=\"crFormula\">Selection formula: " + Enc(part.Formula) + "</p>\n");
                w.Write("<table class=\"crRows\" border=\"1\">\n<tr>");
                foreach (var h in part.Columns) w.Write("<th>" + Enc(h) + "</th>");
                w.Write("</tr>\n");
                foreach (var r in part.Rows)
                {
                    w.Write("<tr>");
                    foreach (var v in r) w.Write("<td>" + Enc(ReportContent.Format(v)) + "</td>");
                    w.Write("</tr>\n");
                }
                w.Write("</table>\n<p class=\"crCount\">" + part.Rows.Count + " record(s)</p>\n");
            }
        }

        private static string Enc(string s) { return HttpUtility.HtmlEncode(s); }
    }
}
