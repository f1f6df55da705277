/*
 * Holds the rich editor's spell-checking settings. These are an on/off flag, two integer tuning
 * values and an optional culture, plus a dictionary collection and spelling options that are
 * created once in the constructor and exposed through get-only properties. Scalar values go
 * through the base class's keyed property store with a fallback default. The nested objects are
 * copied member-wise in Assign and are reported through GetStateManagedObjects so their state is
 * tracked along with the container's.
 */
using System.ComponentModel;
using System.Globalization;
using System.Web.UI;
using DevExpress.Utils;
using DevExpress.Web.Internal;
using DevExpress.Web.ASPxSpellChecker;

namespace DevExpress.Web.ASPxRichEdit {
    public class ASPxRichEditSpellCheckerSettings : ASPxRichEditSettingsBase {
        /// <summary>
        /// Created in the constructor and never replaced; Assign copies into this instance rather
        /// than swapping it.
        /// </summary>
        SpellCheckerDictionaryCollection dictionaries;
        ASPxRichEditOptionsSpelling optionsSpelling;
        public ASPxRichEditSpellCheckerSettings() {
            this.dictionaries = new SpellCheckerDictionaryCollection();
            this.optionsSpelling = new ASPxRichEditOptionsSpelling();
        }

        [DescriptionAttribute("Gets or sets a the spell checking availability."),
        AutoFormatDisable, DefaultValue(false), NotifyParentProperty(true)]
        public bool Enabled {
            // The key string and the fallback false must stay in step with the setter and the
            // DefaultValue attribute, or designer reset and serialization disagree with the stored
            // default.
            get { return GetBoolProperty("Enabled", false); }
            set { SetBoolProperty("Enabled", false, value); }
        }
        [DescriptionAttribute("Gets or sets the parameter used to measure the proximity of words."),
        AutoFormatDisable, DefaultValue(4), NotifyParentProperty(true)]
        public int LevenshteinDistance {
            get { return GetIntProperty("LevenshteinDistance", 4); }
            set {
                // Checked by CommonUtils.CheckNegativeValue before storing, so zero can pass here,
                // unlike SuggestionCount, which goes through the stricter
                // CheckNegativeOrZeroValue.
                CommonUtils.CheckNegativeValue(value, "LevenshteinDistance");
                SetIntProperty("LevenshteinDistance", 4, value);
            }
        }
        [DescriptionAttribute("Gets or sets the number of suggested words displayed in the spelling form."),
        AutoFormatDisable, DefaultValue(5), NotifyParentProperty(true)]
        public int SuggestionCount {
            get { return GetIntProperty("SuggestionCount", 5); }
            set {
                CommonUtils.CheckNegativeOrZeroValue(value, "SuggestionCount");
                SetIntProperty("SuggestionCount", 5, value);
            }
        }
        [DescriptionAttribute("Gets or sets the culture-specific settings of the built-in spell checker."),
        AutoFormatDisable, DefaultValue(null), NotifyParentProperty(true)]
        public CultureInfo Culture {
            // Null, the default, comes back when nothing is stored; the cast assumes only a
            // CultureInfo is ever stored under this key.
            get { return (CultureInfo)GetObjectProperty("Culture", null); }
            set { SetObjectProperty("Culture", null, value); }
        }
        [ DescriptionAttribute("Provides access to a collection of dictionaries."), AutoFormatDisable,
        PersistenceMode(PersistenceMode.InnerProperty), MergableProperty(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content), NotifyParentProperty(true) ]
        public SpellCheckerDictionaryCollection Dictionaries { get { return this.dictionaries; } }

        [DescriptionAttribute("Provides access to basic spelling settings."), AutoFormatDisable,
        PersistenceMode(PersistenceMode.InnerProperty), MergableProperty(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content), NotifyParentProperty(true)]
        public ASPxRichEditOptionsSpelling OptionsSpelling { get { return this.optionsSpelling; } }
        
        public override void Assign(PropertiesBase source) {
            // The try/finally makes EndUpdate run even if a setter's check throws partway, so the
            // update bracket is never left open.
            BeginUpdate();
            try {
                base.Assign(source);
                // A source of another type still has its base part copied, and the spell-checking
                // fields below are left unchanged.
                ASPxRichEditSpellCheckerSettings sourceSettings = source as ASPxRichEditSpellCheckerSettings;
                if(sourceSettings != null) {
                    Enabled = sourceSettings.Enabled;
                    SuggestionCount = sourceSettings.SuggestionCount;
                    LevenshteinDistance = sourceSettings.LevenshteinDistance;
                    // Copies the reference, so both settings objects share the same CultureInfo.
                    Culture = sourceSettings.Culture;
                    Dictionaries.Assign(sourceSettings.Dictionaries);
                    OptionsSpelling.Assign(sourceSettings.OptionsSpelling);
                }
            } finally {
                EndUpdate();
            }
        }
        protected override IStateManager[] GetStateManagedObjects() {
            return new IStateManager[] { OptionsSpelling, Dictionaries };
        }
    }
}
