/*
 * Adjusts upload settings for the file manager in the rich editor's dialogs: upload defaults to
 * off, and validation settings use the rich-edit subtype.
 */
using System.ComponentModel;

namespace DevExpress.Web.ASPxRichEdit {
    public class RichEditDocumentSelectorUploadSettings : FileManagerSettingsUpload {
        public RichEditDocumentSelectorUploadSettings(IPropertiesOwner owner) : base(owner) { }
        [DescriptionAttribute("Gets or sets a value that indicates whether upload is enabled for the FileManager used within some built-in file dialogs."),
        DefaultValue(false)]
        public override bool Enabled { get => base.Enabled; set => base.Enabled = value; }
        [DescriptionAttribute("Gets the upload validation settings applied for the FileManager used within some built-in file dialogs.")]
        public new RichEditFileManagerValidationSettings ValidationSettings { get => base.ValidationSettings as RichEditFileManagerValidationSettings; }
        protected override FileManagerValidationSettings CreateValidationSettings() {
            return new RichEditFileManagerValidationSettings(this);
        }
        protected override bool GetDefaultEnabled() {
            return false;
        }
    }
}
