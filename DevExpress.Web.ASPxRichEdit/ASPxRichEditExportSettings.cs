/*
 * Groups export options for the rich edit control. The outer settings object owns one nested
 * plain-text settings object, created in the constructor and never replaced. Assign on the outer
 * object copies its base state and then delegates to the nested object's Assign, all inside a
 * BeginUpdate/EndUpdate pair. The nested object is also listed in GetStateManagedObjects so its
 * state is handled together with the outer one's.
 */
using DevExpress.Web.ASPxRichEdit.Internal;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Text;
using System.Web.UI;
using DevExpress.Utils.Controls;
using DevExpress.XtraRichEdit;

namespace DevExpress.Web.ASPxRichEdit {
	public class ASPxRichEditExportSettings : ASPxRichEditSettingsBase {
		ASPxRichEditPlainTextExportSettings plainText;
		public ASPxRichEditExportSettings()
			: base() {
			this.plainText = new ASPxRichEditPlainTextExportSettings();
		}
		[DevExpressUtilsLocalizedDescription("RichEditControlExportOptionsPlainText"),
		PersistenceMode(PersistenceMode.InnerProperty),
		MergableProperty(false),
		NotifyParentProperty(true),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		AutoFormatDisable]
		public ASPxRichEditPlainTextExportSettings PlainText { get { return plainText; } }
		public override void Assign(PropertiesBase source) {
			BeginUpdate();
			// The finally block makes EndUpdate run even if a copy throws, so the update bracket
			// is always closed.
			try {
				base.Assign(source);
				ASPxRichEditExportSettings options = source as ASPxRichEditExportSettings;
				if (options != null) {
					this.PlainText.Assign(options.PlainText);
				}
			} finally {
				EndUpdate();
			}
		}
		protected override IStateManager[] GetStateManagedObjects() {
			return new IStateManager[] { PlainText };
		}
	}
	public class ASPxRichEditPlainTextExportSettings : ASPxRichEditSettingsBase {
		public ASPxRichEditPlainTextExportSettings()
			: base() {
		}
		[DevExpressUtilsLocalizedDescription("ASPxRichEditPlainTextExportOptionsEncoding"),
		AutoFormatDisable,
		NotifyParentProperty(true),
		Browsable(false),
		DefaultValue(null),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public System.Text.Encoding Encoding {
			// Stored as an untyped object property and cast back on read; the fallback passed to
			// both calls is Encoding.Default.
			get { return (System.Text.Encoding)GetObjectProperty("Encoding", System.Text.Encoding.Default); }
			set { SetObjectProperty("Encoding", System.Text.Encoding.Default, value); }
		}
		public override void Assign(PropertiesBase source) {
			base.Assign(source);
			ASPxRichEditPlainTextExportSettings options = source as ASPxRichEditPlainTextExportSettings;
			if (options != null) {
				this.Encoding = options.Encoding;
			}
		}
	}
}
