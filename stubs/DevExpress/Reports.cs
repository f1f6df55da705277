// Stand-in for DevExpress.XtraReports (XtraReport, ASPxWebDocumentViewer, ReportStorageWebExtension, DefaultReportDesignerContainer): a report is its layout file's text; the viewer shows the file name and the layout XML as text.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Web.UI;

namespace DevExpress.XtraReports.UI
{
    [Serializable]
    public class XtraReport : IDisposable
    {
        // The layout's name (file name) and text (the .repx XML).
        internal string LayoutName { get; private set; } = "";
        internal string LayoutText { get; private set; } = "";

        public object DataSource { get; set; }

        public void LoadLayout(string fileName)
        {
            LayoutText = File.ReadAllText(fileName);
            LayoutName = Path.GetFileName(fileName);
        }

        public void LoadLayout(Stream stream)
        {
            using (StreamReader reader = new StreamReader(stream, Encoding.UTF8, true, 4096, true)) LayoutText = reader.ReadToEnd();
            FileStream fs = stream as FileStream;
            LayoutName = fs == null ? "" : Path.GetFileName(fs.Name);
        }

        public void Dispose() { }
    }
}

namespace DevExpress.XtraReports.Web.Extensions
{
    using DevExpress.XtraReports.UI;

    // Base of a report storage: reports addressed by URL strings.
    public abstract class ReportStorageWebExtension
    {
        internal static ReportStorageWebExtension Registered { get; private set; }

        // The last registration wins.
        public static void RegisterExtensionGlobal(ReportStorageWebExtension extension) { Registered = extension; }

        public virtual bool IsValidUrl(string url) { return false; }
        public virtual byte[] GetData(string url) { throw new NotSupportedException("This report storage cannot read reports."); }
    }
}

namespace DevExpress.XtraReports.Web.ReportDesigner
{
    public static class DefaultReportDesignerContainer
    {
        public static void EnableCustomSql() { }
    }
}

namespace DevExpress.XtraReports.Web
{
    using DevExpress.XtraReports.UI;
    using DevExpress.XtraReports.Web.Extensions;

    // Shows the opened report's file name and layout XML (HTML-encoded); kept across postbacks.
    public class ASPxWebDocumentViewer : DevExpress.Web.ASPxWebControl
    {
        public static void StaticInitialize() { }

        public void OpenReport(XtraReport report)
        {
            ViewState["ReportName"] = report.LayoutName;
            ViewState["ReportText"] = report.LayoutText;
        }

        // Reads the report from the registered report storage.
        public void OpenReport(string reportUrl)
        {
            ReportStorageWebExtension storage = ReportStorageWebExtension.Registered;
            if (storage == null) throw new InvalidOperationException("No report storage is registered.");
            XtraReport report = new XtraReport();
            using (MemoryStream ms = new MemoryStream(storage.GetData(reportUrl))) report.LoadLayout(ms);
            OpenReport(report);
            ViewState["ReportName"] = reportUrl;
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            string text = (string)ViewState["ReportText"];
            if (text == null) return;
            DevExpress.Web.Internal.DocumentControlBase.RenderDocument(writer, (string)ViewState["ReportName"], text, text.Length);
        }
    }
}
