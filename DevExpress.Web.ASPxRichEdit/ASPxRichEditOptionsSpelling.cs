/*
 * Holds the rich edit control's spell-checking options as six boolean flags, kept in the base
 * class's property storage under their own names. Each getter and setter passes the same default,
 * which matches the DefaultValue attribute: five flags default to true, and IgnoreRepeatedWords
 * defaults to false. Assign copies all six flags from a source of the same type after the base
 * copy. A source of any other type gets only the base copy.
 */
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using DevExpress.Web;
using DevExpress.Web.ASPxSpellChecker;
using DevExpress.Web.Internal;
using Str = DevExpress.XtraRichEdit.Localization.StringId;
using DevExpress.Web.ASPxRichEdit.Internal;
using DevExpress.Utils.Controls;
using DevExpress.XtraRichEdit.API.Native;
using DevExpress.SpellChecker.Internal;
namespace DevExpress.Web.ASPxRichEdit {
	public class ASPxRichEditOptionsSpelling : ASPxRichEditSettingsBase {
		public ASPxRichEditOptionsSpelling() : base() { }
		[DevExpressXtraRichEditLocalizedDescription("ASPxRichEditOptionsSpellCheckerIgnoreUpperCaseWords"),
	AutoFormatDisable,
	NotifyParentProperty(true)]
		[DefaultValue(true)]
		public bool IgnoreUpperCaseWords {
			get { return GetBoolProperty("IgnoreUpperCaseWords", true); }
			set { SetBoolProperty("IgnoreUpperCaseWords", true, value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("ASPxRichEditOptionsSpellCheckerIgnoreMixedCaseWords"),
	AutoFormatDisable,
	NotifyParentProperty(true)]
		[DefaultValue(true)]
		public bool IgnoreMixedCaseWords {
			get { return GetBoolProperty("IgnoreMixedCaseWords", true); }
			set { SetBoolProperty("IgnoreMixedCaseWords", true, value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("ASPxRichEditOptionsSpellCheckerIgnoreWordsWithNumbers"),
	AutoFormatDisable,
	NotifyParentProperty(true)]
		[DefaultValue(true)]
		public bool IgnoreWordsWithNumbers {
			get { return GetBoolProperty("IgnoreWordsWithNumbers", true); }
			set { SetBoolProperty("IgnoreWordsWithNumbers", true, value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("ASPxRichEditOptionsSpellCheckerIgnoreRepeatedWords"),
	AutoFormatDisable,
	NotifyParentProperty(true)]
		[DefaultValue(false)]
		public bool IgnoreRepeatedWords {
			get { return GetBoolProperty("IgnoreRepeatedWords", false); }
			set { SetBoolProperty("IgnoreRepeatedWords", false, value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("ASPxRichEditOptionsSpellCheckerIgnoreEmails"),
	AutoFormatDisable,
	NotifyParentProperty(true)]
		[DefaultValue(true)]
		public bool IgnoreEmails {
			get { return GetBoolProperty("IgnoreEmails", true); }
			set { SetBoolProperty("IgnoreEmails", true, value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("ASPxRichEditOptionsSpellCheckerIgnoreUri"),
		AutoFormatDisable,
		NotifyParentProperty(true)]
		[DefaultValue(true)]
		public bool IgnoreUri {
			get { return GetBoolProperty("IgnoreUri", true); }
			set { SetBoolProperty("IgnoreUri", true, value); }
		}
		public override void Assign(PropertiesBase source) {
			base.Assign(source);
			// The cast filters the source: an unrelated PropertiesBase yields null, and the six
			// flags stay as they were.
			ASPxRichEditOptionsSpelling options = source as ASPxRichEditOptionsSpelling;
			if (options != null) {
				// The copy order differs from the declaration order. Each setter writes its own
				// key, so the order does not change the result.
				this.IgnoreMixedCaseWords = options.IgnoreMixedCaseWords;
				this.IgnoreRepeatedWords = options.IgnoreRepeatedWords;
				this.IgnoreUpperCaseWords = options.IgnoreUpperCaseWords;
				this.IgnoreUri = options.IgnoreUri;
				this.IgnoreWordsWithNumbers = options.IgnoreWordsWithNumbers;
				this.IgnoreEmails = options.IgnoreEmails;
			}
		}
	}
}
