/*
 * Supplies the web editor's own document model by substituting subclasses at each point where the
 * base rich edit server creates something. The outer server returns true for forced export-model
 * creation and hands out ASPxInnerRichEditDocumentServer instances. Those in turn build an
 * ASPxDocumentModel whenever the base asks for a new model. ASPxDocumentModel applies its fixed
 * settings in both constructors, and its CreateNew overloads return the same type, so every model
 * made through these servers carries those settings.
 */
using DevExpress.XtraRichEdit.Internal;
using DevExpress.XtraRichEdit.Model;
using DevExpress.XtraRichEdit.Model.History;

namespace DevExpress.Web.ASPxRichEdit.Internal {
    public class ASPxInternalRichEditDocumentServer : InternalRichEditDocumentServer {
        public ASPxInternalRichEditDocumentServer()
            : base(RichEditDocumentFormatsDependecies.CreateDocumentFormatsDependecies()) {
        }
        protected override bool ForceCreateModelForExportCore() {
            return true;
        }
        /// <summary>
        /// Picks the constructor by whether a model was passed: null lets the inner server create
        /// its own model through CreateDocumentModelCore, otherwise the given model is wrapped as
        /// is.
        /// </summary>
        protected internal override InnerRichEditDocumentServer CreateInnerServer(DocumentModel documentModel) {
            return documentModel == null ? 
                new ASPxInnerRichEditDocumentServer(this) as InnerRichEditDocumentServer :
                new ASPxInnerRichEditDocumentServer(this, documentModel) as InnerRichEditDocumentServer;
            }
    }

    public class ASPxInnerRichEditDocumentServer : InnerRichEditDocumentServer {
        public ASPxInnerRichEditDocumentServer(IInnerRichEditDocumentServerOwner owner)
            : base(owner) {
        }
        public ASPxInnerRichEditDocumentServer(IInnerRichEditDocumentServerOwner owner, DocumentModel documentModel)
            : base(owner, documentModel) {
        }
        protected override DocumentModel CreateDocumentModelCore() {
            return new ASPxDocumentModel(RichEditDocumentFormatsDependecies.CreateDocumentFormatsDependecies());
        }
    }

    public class ASPxDocumentModel : DocumentModel {
        /// <summary>
        /// Used as a composite format string with the field name in {0}, so a merge field named
        /// City is shown as &lt;&lt;City&gt;&gt;.
        /// </summary>
        const string aspxFieldNameFormatString = "<<{0}>>";
        public ASPxDocumentModel(DevExpress.XtraRichEdit.Internal.DocumentFormatsDependencies dependencies)
            : base(dependencies) {
            ApplySpecificSettings();
        }
        protected internal ASPxDocumentModel(bool addDefaultsList, bool changeDefaultTableStyle, DevExpress.XtraRichEdit.Internal.DocumentFormatsDependencies dependencies)
            : base(addDefaultsList, changeDefaultTableStyle, dependencies) {
            ApplySpecificSettings();
        }
        /// <summary>
        /// Runs from both constructors after the base constructor has finished, so the settings are
        /// already in place when a caller first gets the model.
        /// </summary>
        void ApplySpecificSettings() {
            ForceCreateModelForExport = true;
            MailMergeOptions.FieldNameFormatString = aspxFieldNameFormatString;
        }
        /// <summary>
        /// Always reports false and discards any assigned value, so theme fonts cannot be turned on
        /// for this model.
        /// </summary>
        public override bool UseThemeFonts {
            get { return false; }
            set { }
        }
        /// <summary>
        /// Defaults to false; while true, OnMailMergeCurrentRowChanged skips the base handler, so
        /// row changes are not passed on.
        /// </summary>
        internal bool SuppressMailMergeEvents { get; set; }
        public override DocumentModel CreateNew() {
            return (DocumentModel)new ASPxDocumentModel(DocumentFormatsDependencies);
        }
        public override DocumentModel CreateNew(bool addDefaultLists, bool changeDefaultTableStyle) {
            return (DocumentModel)new ASPxDocumentModel(addDefaultLists, changeDefaultTableStyle, DocumentFormatsDependencies);
        }
        protected override DevExpress.Office.Model.ImageCacheBase CreateImageCache() {
            return new DevExpress.Office.Model.PersistentImageCache(this);
        }
        /// <summary>
        /// Field updating is switched on after the base call, so this is the value in force once
        /// the base preparation has run.
        /// </summary>
        public override void BeginSetContentForExport() {
            base.BeginSetContentForExport();
            FieldOptions.UpdateFields = true;
        }
        /// <summary>
        /// Whatever compatibility settings the base-built export model carries are reset before it
        /// is handed back.
        /// </summary>
        public override DocumentModel CreateDocumentModelForExport(System.Action<DocumentModel> initializeEmptyDocumentModel) {
            DocumentModel documentModel = base.CreateDocumentModelForExport(initializeEmptyDocumentModel);
            documentModel.CompatibilitySettings.Reset();
            return documentModel;
        }
        protected internal override void OnMailMergeCurrentRowChanged(object sender, System.EventArgs e) {
            if(!SuppressMailMergeEvents)
                base.OnMailMergeCurrentRowChanged(sender, e);
        }
    }
}
