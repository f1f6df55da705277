/*
 * Builds printable documents from a tree list and writes them as PDF, RTF, DOCX, XLS or XLSX,
 * either to a caller's stream or to the page's HTTP response. The stream path runs through
 * WriteDocumentToStream. It first raises BeforeExport so handlers may replace the options, then
 * picks a format writer by target. Each writer builds a fresh link over a new printing system
 * before exporting. The tree list, settings and styles are read through the owner on each access,
 * so they reflect its state at the time of the call. A second path, the Printable region, lets an
 * outside printing system drive one link through initialize, create-area and finalize calls in
 * that order.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Web.UI;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.Utils.About;
using DevExpress.Utils.Drawing;
using DevExpress.Web.ASPxTreeList.Export;
using DevExpress.Web.Internal;
using DevExpress.XtraPrinting;

namespace DevExpress.Web.ASPxTreeList.Internal {
    /// <summary>
    /// The helper keeps no copy of the tree list, settings or styles. Handlers for its two events
    /// are stored in one lazily created handler list, keyed by the two static objects below.
    /// </summary>
    public class TreeListExportHelper {
        /// <summary>
        /// These are used only as keys in the handler list; plain objects compare by reference, so
        /// each key stands for exactly one event.
        /// </summary>
        protected static readonly object EventRenderBrick = new object();
        protected static readonly object EventBeforeExport = new object();

        protected ITreeListExportOwner Owner { get; private set; }
        protected internal ASPxTreeList TreeList { get { return Owner.ExportTreeList; } }
        protected internal ASPxTreeListPrintSettings Settings { get { return Owner.ExportSettings; } }
        protected internal TreeListExportStyles Styles { get { return Owner.ExportStyles; } }

        public TreeListExportHelper(ITreeListExportOwner exportProps) {
            Owner = exportProps;
        }

        /// <summary>
        /// Builds a new document on every call. A fresh link gets its own printing system plus the
        /// paper kind and name from the page settings, and then CreateDocument lays out the tree
        /// list. Throws when the owner supplies no tree list.
        /// </summary>
        protected internal ASPxTreeListLink CreateLink() {
            if (TreeList == null) {
                throw new ArgumentNullException("TreeList");
            }

            ASPxTreeListLink result = GetPrintableLink();
            result.PrintingSystemBase = new PrintingSystemBase();
            result.PaperKind = Settings.PageSettings.PaperKind;
            result.PaperName = Settings.PageSettings.PaperName;
            if (IsRightToLeft() && result.PrintingSystemBase.Document != null) {
                result.RightToLeftLayout = true;
            }
            result.CreateDocument();
            return result;
        }

        /// <summary>
        /// Virtual so that a subclass can supply a derived link. Both CreateLink and
        /// BasePrintableInitialize obtain their link here.
        /// </summary>
        protected virtual ASPxTreeListLink GetPrintableLink() {
            return new ASPxTreeListLink(this);
        }

        /// <summary>
        /// The export setting overrides the control. Default falls back to the tree list's own
        /// direction, True forces right-to-left, and any other value turns it off.
        /// </summary>
        protected internal bool IsRightToLeft() {
            if (Settings.RightToLeft == DefaultBoolean.Default)
                return TreeList.IsRightToLeftInternal;
            else
                return Settings.RightToLeft == DefaultBoolean.True;
        }

        private EventHandlerList events;
        /// <summary>
        /// Created on first access, so a helper with no subscribers never allocates the list.
        /// </summary>
        protected EventHandlerList Events { get { if (events == null) events = new EventHandlerList(); return events; } set { events = value; } }
        public event ASPxTreeListBeforeExportEventHandler BeforeExport {
            add { Events.AddHandler(EventBeforeExport, value); }
            remove { Events.RemoveHandler(EventBeforeExport, value); }
        }
        /// <summary>
        /// Returns null when nobody has subscribed, so the caller keeps its own options. Otherwise
        /// the handlers receive the given options, or the defaults for the target when options is
        /// null, and may change them through the returned args.
        /// </summary>
        protected internal ASPxGridBeforeExportEventArgs RaiseBeforeExport(ExportOptionsBase options, ExportTarget target) {
            ASPxTreeListBeforeExportEventHandler handler = (ASPxTreeListBeforeExportEventHandler)Events[EventBeforeExport];
            if (handler == null) return null;
            ASPxGridBeforeExportEventArgs args = new ASPxGridBeforeExportEventArgs(options ?? GridExportHelper.GetDefaultExportOptions(target), target);
            handler(Owner, args);
            return args;
        }

        public event ASPxTreeListRenderBrickEventHandler RenderBrick {
            add { Events.AddHandler(EventRenderBrick, value); }
            remove { Events.RemoveHandler(EventRenderBrick, value); }
        }
        protected internal void RaiseRenderBrick(ASPxTreeListExportRenderBrickEventArgs e) {
            var handler = (ASPxTreeListRenderBrickEventHandler)Events[EventRenderBrick];
            if (handler != null) handler(Owner, e);
        }

        /// <summary>
        /// Example: a Pdf export with null options and one BeforeExport handler. The handler sees
        /// the default Pdf options, and whatever args.ExportOptions holds after it returns is
        /// passed to WritePdfCore. With no handler, the null options go through unchanged.
        /// </summary>
        public void WriteDocumentToStream(Stream stream, ExportOptionsBase options, ExportTarget target) {
            ASPxGridBeforeExportEventArgs e = RaiseBeforeExport(options, target);
            if (e != null) options = e.ExportOptions;
            Action<Stream, ExportOptionsBase> act = GetExportAction(target);
            act(stream, options);
        }

        /// <summary>
        /// The document is written in full into a memory stream. That stream is then handed to the
        /// response write and disposed once the write returns.
        /// </summary>
        protected virtual void WriteToResponse(string fileName, bool saveAsFile, string fileFormat, ExportOptionsBase options, ExportTarget target) {
            using(MemoryStream stream = new MemoryStream()) {
                WriteDocumentToStream(stream, options, target);
                HttpUtils.WriteFileToResponse(TreeList.Page, stream, fileName, saveAsFile, fileFormat);
            }
        }
        /// <summary>
        /// Each of the five targets maps to its own writer; any other target yields null.
        /// </summary>
        protected virtual Action<Stream, ExportOptionsBase> GetExportAction(ExportTarget target) {
            switch (target) {
                case ExportTarget.Pdf: return WritePdfCore;
                case ExportTarget.Rtf: return WriteRtfCore;
                case ExportTarget.Docx: return WriteDocxCore;
                case ExportTarget.Xls: return WriteXlsCore;
                case ExportTarget.Xlsx: return WriteXlsxCore;
            }
            return null;
        }

        /// <summary>
        /// With null options, the printing system's own defaults apply. Otherwise the options are
        /// passed on as PdfExportOptions. Each call builds a new link, so the tree list is laid out
        /// again for every export.
        /// </summary>
        protected internal void WritePdfCore(Stream stream, ExportOptionsBase options) {
            PdfExportOptions defaultOptions = options as PdfExportOptions;
            if(options == null)
                CreateLink().PrintingSystemBase.ExportToPdf(stream);
            else
                CreateLink().PrintingSystemBase.ExportToPdf(stream, defaultOptions);
        }
        /// <summary>
        /// Each response helper passes WriteToResponse the file extension and the target that match
        /// its format.
        /// </summary>
        protected internal void WritePdfToResponse(string fileName, bool saveAsFile, PdfExportOptions exportOptions) {
            WriteToResponse(fileName, saveAsFile, "pdf", exportOptions, ExportTarget.Pdf);
        }
        /// <summary>
        /// Follows the same steps as WritePdfCore, using XLS export.
        /// </summary>
        protected internal void WriteXlsCore(Stream stream, ExportOptionsBase options) {
            XlsExportOptions defaultOptions = options as XlsExportOptions;
            if(options == null)
                CreateLink().PrintingSystemBase.ExportToXls(stream);
            else
                CreateLink().PrintingSystemBase.ExportToXls(stream, defaultOptions);
        }
        protected internal void WriteXlsToResponse(string fileName, bool saveAsFile, XlsExportOptions exportOptions) {
            WriteToResponse(fileName, saveAsFile, "xls", exportOptions, ExportTarget.Xls);
        }
        /// <summary>
        /// Follows the same steps as WritePdfCore, using XLSX export.
        /// </summary>
        protected internal void WriteXlsxCore(Stream stream, ExportOptionsBase options) {
            XlsxExportOptions defaultOptions = options as XlsxExportOptions;
            if(options == null)
                CreateLink().PrintingSystemBase.ExportToXlsx(stream);
            else
                CreateLink().PrintingSystemBase.ExportToXlsx(stream, defaultOptions);
        }
        protected internal void WriteXlsxToResponse(string fileName, bool saveAsFile, XlsxExportOptions exportOptions) {
            WriteToResponse(fileName, saveAsFile, "xlsx", exportOptions, ExportTarget.Xlsx);
        }
        /// <summary>
        /// Follows the same steps as WritePdfCore, using RTF export.
        /// </summary>
        protected internal void WriteRtfCore(Stream stream, ExportOptionsBase options) {
            RtfExportOptions defaultOptions = options as RtfExportOptions;
            if(options == null)
                CreateLink().PrintingSystemBase.ExportToRtf(stream);
            else
                CreateLink().PrintingSystemBase.ExportToRtf(stream, defaultOptions);
        }
        protected internal void WriteRtfToResponse(string fileName, bool saveAsFile, RtfExportOptions exportOptions) {
            WriteToResponse(fileName, saveAsFile, "rtf", exportOptions, ExportTarget.Rtf);
        }
        /// <summary>
        /// Follows the same steps as WritePdfCore, using DOCX export.
        /// </summary>
        protected internal void WriteDocxCore(Stream stream, ExportOptionsBase options) {
            DocxExportOptions defaultOptions = options as DocxExportOptions;
            if (options == null)
                CreateLink().PrintingSystemBase.ExportToDocx(stream);
            else
                CreateLink().PrintingSystemBase.ExportToDocx(stream, defaultOptions);
        }
        protected internal void WriteDocxToResponse(string fileName, bool saveAsFile, DocxExportOptions exportOptions) {
            WriteToResponse(fileName, saveAsFile, "docx", exportOptions, ExportTarget.Docx);
        }

        #region Printable
        /// <summary>
        /// Set only between BasePrintableInitialize and BasePrintableFinalize;
        /// BasePrintableCreateArea depends on it being set.
        /// </summary>
        protected ASPxTreeListLink PrintableLink {
            get;
            private set;
        }
        /// <summary>
        /// Must be called first. It creates the link and attaches it to the supplied printing
        /// system, which has to be a PrintingSystemBase or the cast throws. The link argument is
        /// not used.
        /// </summary>
        public void BasePrintableInitialize(IPrintingSystem ps, ILink link) {
            this.PrintableLink = GetPrintableLink();
            PrintableLink.PrintingSystemBase = (PrintingSystemBase)ps;
            PrintableLink.InitializePrintableLink();
        }
        /// <summary>
        /// Forwards each area request to the link created during initialization.
        /// </summary>
        public void BasePrintableCreateArea(string areaName, IBrickGraphics graph) {
            PrintableLink.CreateArea(areaName, graph);
        }
        /// <summary>
        /// Finalizes, disposes and then clears the link, so any later area request needs a new
        /// initialize call first.
        /// </summary>
        public void BasePrintableFinalize(IPrintingSystem ps, ILink link) {
            PrintableLink.FinalizePrintableLink();
            PrintableLink.Dispose();
            PrintableLink = null;
        }
        #endregion
    }

    /// <summary>
    /// Reports one fixed product kind to the license provider it derives from.
    /// </summary>
    public class ASPxTreeListLicenseProvider : DXLicenseProvider {
        protected override DevExpress.Utils.About.ProductKind Kind { get { return DevExpress.Utils.About.ProductKind.DXperienceWeb; } }
    }
}
