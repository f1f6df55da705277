/*
 * Holds the Insert Image dialog's one option, whether the local file upload section is shown, kept
 * in the base keyed property store and defaulting to true.
 */
using System.ComponentModel;

namespace DevExpress.Web.ASPxRichEdit {
    public class RichEditInsertPictureDialogSettings : ASPxRichEditSettingsBase {
        public RichEditInsertPictureDialogSettings(IPropertiesOwner owner) : base(owner) { }
        [DescriptionAttribute("Gets or sets a value that specifies whether a section that allows end-users to upload their local files is displayed within the Insert Image built-in dialog form."),
        DefaultValue(true), NotifyParentProperty(true)]
        public bool ShowFileUploadSection {
            // Getter and setter must use the same key and default as the DefaultValue attribute,
            // or designer reset and serialization disagree.
            get { return GetBoolProperty("ShowFileUploadSection", true); }
            set { SetBoolProperty("ShowFileUploadSection", true, value); }
        }
        public override void Assign(PropertiesBase source) {
            BeginUpdate();
            try {
                base.Assign(source);
                RichEditInsertPictureDialogSettings sourceSettings = source as RichEditInsertPictureDialogSettings;
                if(sourceSettings != null) {
                    // Reached only when the source is the same settings type; otherwise just the
                    // base part was copied, inside the BeginUpdate/EndUpdate bracket.
                    ShowFileUploadSection = sourceSettings.ShowFileUploadSection;
                }
            }
            finally {
                EndUpdate();
            }
        }
    }
}
