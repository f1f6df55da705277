/*
 * Holds the Insert Hyperlink dialog's single option, whether the e-mail address section is shown,
 * stored in the base keyed property store with true as its default.
 */
using System.ComponentModel;

namespace DevExpress.Web.ASPxRichEdit {
    public class RichEditInsertLinkDialogSettings : ASPxRichEditSettingsBase {
        public RichEditInsertLinkDialogSettings(IPropertiesOwner owner) : base(owner) { }
        [DescriptionAttribute("Gets or sets a value that specifies whether a section that allows an e-mail address to be entered is displayed within the Insert Hyperlink built-in dialog form."),
        DefaultValue(true), NotifyParentProperty(true)]
        public bool ShowEmailAddressSection {
            // The key and the fallback true must match the setter and the DefaultValue attribute.
            get { return GetBoolProperty("ShowEmailAddressSection", true); }
            set { SetBoolProperty("ShowEmailAddressSection", true, value); }
        }
        public override void Assign(PropertiesBase source) {
            // EndUpdate in finally closes the update bracket even if base.Assign throws, and a
            // source of another type copies only the base part.
            BeginUpdate();
            try {
                base.Assign(source);
                RichEditInsertLinkDialogSettings sourceSettings = source as RichEditInsertLinkDialogSettings;
                if(sourceSettings != null) {
                    ShowEmailAddressSection = sourceSettings.ShowEmailAddressSection;
                }
            }
            finally {
                EndUpdate();
            }
        }
    }
}
