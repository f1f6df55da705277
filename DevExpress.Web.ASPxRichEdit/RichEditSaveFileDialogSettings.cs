/*
 * Holds the Save File dialog's section-display mode, an enum kept in the base keyed property store
 * that defaults to ShowAllSections, and copies it between instances in Assign.
 */
using System.ComponentModel;

namespace DevExpress.Web.ASPxRichEdit {
    public class RichEditSaveFileDialogSettings : ASPxRichEditSettingsBase {
        public RichEditSaveFileDialogSettings(IPropertiesOwner owner) : base(owner) { }
        [DescriptionAttribute("Gets or sets a value that specifies which sections are displayed within the Save File dialog form."),
        NotifyParentProperty(true), DefaultValue(SaveFileDialogDisplaySectionMode.ShowAllSections)]
        public SaveFileDialogDisplaySectionMode DisplaySectionMode {
            // The fallback ShowAllSections is what the getter returns when no value is stored; it
            // must match the setter and the DefaultValue attribute.
            get { return GetEnumProperty("DisplaySectionMode", SaveFileDialogDisplaySectionMode.ShowAllSections); }
            set { SetEnumProperty("DisplaySectionMode", SaveFileDialogDisplaySectionMode.ShowAllSections, value); }
        }
        public override void Assign(PropertiesBase source) {
            BeginUpdate();
            try {
                base.Assign(source);
                RichEditSaveFileDialogSettings sourceSettings = source as RichEditSaveFileDialogSettings;
                if(sourceSettings != null) {
                    DisplaySectionMode = sourceSettings.DisplaySectionMode;
                }
            }
            finally {
                // Runs even if copying throws, so BeginUpdate is always paired with EndUpdate.
                EndUpdate();
            }
        }
    }
}
