/*
 * Narrows the document selector's file manager to a fixed list of document extensions, and
 * supplies the designer's reset and should-serialize hooks measured against that list.
 */
using System.ComponentModel;
using System.Linq;

namespace DevExpress.Web.ASPxRichEdit {
    public class RichEditDocumentSelectorCommonSettings : RichEditFileManagerCommonSettings {
        private static string[] DefaultAllowedExtensions = new string[] { ".doc", ".docx", ".epub", ".html", ".htm", ".mht", ".mhtml", ".odt", ".txt", ".rtf", ".xml" };

        public RichEditDocumentSelectorCommonSettings(IPropertiesOwner owner) : base(owner) { }
        [DescriptionAttribute("Gets or sets the file extensions allowed for display in the FileManager used within file dialogs.")]
        public override string[] AllowedFileExtensions { get => base.AllowedFileExtensions; set => base.AllowedFileExtensions = value; }
        protected bool ShouldSerializeAllowedFileExtensions() {
            // SequenceEqual compares order and case, so the same extensions listed in another
            // order count as changed and get serialized.
            return !AllowedFileExtensions.SequenceEqual(DefaultAllowedExtensions);
        }
        protected void ResetAllowedFileExtensions() {
            // Passes the shared static array itself to the setter.
            AllowedFileExtensions = DefaultAllowedExtensions;
        }
        protected override string[] GetDefaultAllowedFileExtensions() {
            return DefaultAllowedExtensions;
        }
    }
}
