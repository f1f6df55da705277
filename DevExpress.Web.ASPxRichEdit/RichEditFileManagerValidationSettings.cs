/*
 * Sets a 30 MB default upload size limit for the file manager embedded in rich-edit dialogs.
 */
using System.ComponentModel;
using DevExpress.Utils;

namespace DevExpress.Web.ASPxRichEdit {
    public class RichEditFileManagerValidationSettings : FileManagerValidationSettings {
        /// <summary>
        /// The L suffix keeps the product in long: 30 × 1024 × 1024 = 31,457,280 bytes, and the
        /// same constant feeds both DefaultValue and GetMaxFileSizeDefaultValue so they agree.
        /// </summary>
        private const long MaxFileSizeDefaultValue = 30L * 1024 * 1024;

        public RichEditFileManagerValidationSettings(IPropertiesOwner owner) : base(owner) { }
        [DescriptionAttribute("Gets or sets the maximum size of an uploaded file within the FileManager embedded into certain built-in dialogs."),
        DefaultValue(MaxFileSizeDefaultValue), AutoFormatDisable, Localizable(false), NotifyParentProperty(true)]
        public override long MaxFileSize { get => base.MaxFileSize; set => base.MaxFileSize = value; }
        protected override long GetMaxFileSizeDefaultValue() {
            return MaxFileSizeDefaultValue;
        }
    }
}
