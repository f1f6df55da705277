/*
 * Auto-correct options whose flags live in a RichEditOptionsStateManager, reached through
 * ISettingsWithExternalStateManager, rather than in the base options class. Each overridden flag
 * reads and writes that manager under its own name with a fixed default: EnableAutomaticNumbering
 * defaults to true and the other flags to false. The replacement table and its case-sensitivity
 * flag sit in a separate settings object that is created once and exposed read-only. Assign copies
 * the base options, then the four visible flags and the replacement table.
 * UseSpellCheckerSuggestions is hidden from the designer, and this override's own copying leaves
 * it out.
 */
using System.ComponentModel;
using DevExpress.XtraSpellChecker;
using DevExpress.XtraSpellChecker.Native;
using DevExpress.Utils.Controls;
using System.Web.UI;
using DevExpress.XtraRichEdit;
using DevExpress.Web.ASPxRichEdit.Internal;
using DevExpress.Web.ASPxRichEdit.Internal.SpellChecker;
namespace DevExpress.Web.ASPxRichEdit {
    public class ASPxRichEditAutoCorrectSettings : AutoCorrectOptions, ISettingsWithExternalStateManager {
        ASPxRichEditAutoCorrectReplaceInfoCollectionSettings replaceTable;
        RichEditOptionsStateManager ISettingsWithExternalStateManager.StateManager {
            get { return stateManager; }
        }
        /// <summary>
        /// The field initializer runs before the constructor body, so every property getter has a
        /// manager to read from.
        /// </summary>
        RichEditOptionsStateManager stateManager = new RichEditOptionsStateManager();
        public ASPxRichEditAutoCorrectSettings() {
            replaceTable = new ASPxRichEditAutoCorrectReplaceInfoCollectionSettings();
        }
        [DescriptionAttribute("Gets or sets whether the control should automatically create numbered or bulleted lists when certain symbols are typed.")]
		[DefaultValue(true)]
        [NotifyParentProperty(true)]
        public bool EnableAutomaticNumbering {
            // Yields true until a value is stored. The DefaultValue(true) attribute matches this,
            // so the designer persists only a false value.
            get { return stateManager.GetPropertyValue<bool>("EnableAutomaticNumbering", true); }
            set { stateManager.SetPropertyValue<bool>("EnableAutomaticNumbering", true, value); }
        }
        [DescriptionAttribute("Gets or sets whether the control should correct words that start with two capital letters by changing the second letter to lowercase.")]
        [DefaultValue(false)]
        public override bool CorrectTwoInitialCapitals {
            get { return stateManager.GetPropertyValue<bool>("CorrectTwoInitialCapitals", false); }
            set { stateManager.SetPropertyValue<bool>("CorrectTwoInitialCapitals", false, value); }
        }
        [DescriptionAttribute("Gets or sets whether the control should detect URL strings and format them as hyperlinks.")]
        [DefaultValue(false)]
        public override bool DetectUrls {
            get { return stateManager.GetPropertyValue<bool>("DetectUrls", false); }
            set { stateManager.SetPropertyValue<bool>("DetectUrls", false, value); }
        }
		[DescriptionAttribute("Gets or sets whether the control should replace the typed text if it matches to one of the ASPxRichEditAutoCorrectReplaceInfoCollection dictionary’s entries.")]
        [DefaultValue(false)]
        public override bool ReplaceTextAsYouType {
            get { return stateManager.GetPropertyValue<bool>("ReplaceTextAsYouType", false); }
            set { stateManager.SetPropertyValue<bool>("ReplaceTextAsYouType", false, value); }
        }
        [
        DescriptionAttribute("Provides access to options specific to the collection of ASPxRichEditAutoCorrectReplaceInfo items."),
        PersistenceMode(PersistenceMode.InnerProperty), MergableProperty(false), NotifyParentProperty(true),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
        AutoFormatDisable]
        public ASPxRichEditAutoCorrectReplaceInfoCollectionSettings ReplaceInfoCollectionSettings {
            get {
                return replaceTable;
            }
        }
        [
            Browsable(false),
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never),
        ]
        public override bool UseSpellCheckerSuggestions {
            // Hidden from the property grid and designer serialization, but still stored in the
            // same manager with a default of false.
            get { return stateManager.GetPropertyValue<bool>("UseSpellCheckerSuggestions", false); }
            set { stateManager.SetPropertyValue<bool>("UseSpellCheckerSuggestions", false, value); }
        }
        public override void Assign(BaseOptions options) {
            // The base copy runs first, so the values read from the same type's state manager
            // below win over anything the base assigned.
            base.Assign(options);
            ASPxRichEditAutoCorrectSettings settings = options as ASPxRichEditAutoCorrectSettings;
            if (settings != null) {
                this.EnableAutomaticNumbering = settings.EnableAutomaticNumbering;
                this.CorrectTwoInitialCapitals = settings.CorrectTwoInitialCapitals;
                this.DetectUrls = settings.DetectUrls;
                this.ReplaceTextAsYouType = settings.ReplaceTextAsYouType;
                // ReplaceInfoCollectionSettings has no setter, so the table is copied in place.
                this.ReplaceInfoCollectionSettings.Assign(settings.ReplaceInfoCollectionSettings);
            }
        }
    }
}
