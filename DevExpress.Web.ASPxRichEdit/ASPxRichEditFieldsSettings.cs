/*
 * Stores two boolean field-update options, both defaulting to true, in the base class's property
 * storage by string key. Assign copies both values from a source of the same type inside a
 * BeginUpdate/EndUpdate pair. EndUpdate sits in a finally block, so it runs even when copying
 * throws.
 */
using DevExpress.Web.ASPxRichEdit.Internal;
using System.ComponentModel;
using System.ComponentModel.Design;
using DevExpress.Utils.Controls;

namespace DevExpress.Web.ASPxRichEdit {
	public class ASPxRichEditFieldsSettings : ASPxRichEditSettingsBase {
		[DevExpressXtraRichEditLocalizedDescription("RichEditControlFieldsOptionsUpdateFieldsBeforePrint"),
AutoFormatDisable,
NotifyParentProperty(true)]
		[DefaultValue(true)]
		public bool UpdateFieldsBeforePrint {
			get { return GetBoolProperty("UpdateFieldsBeforePrint", true); }
			set { SetBoolProperty("UpdateFieldsBeforePrint", true, value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("RichEditControlFieldOptionsUpdateFieldOnPaste"),
AutoFormatDisable,
NotifyParentProperty(true)]
		[DefaultValue(true)]
		public bool UpdateFieldsOnPaste {
			get { return GetBoolProperty("UpdateFieldsOnPaste", true); }
			set { SetBoolProperty("UpdateFieldsOnPaste", true, value); }
		}
		public override void Assign(PropertiesBase source) {
			BeginUpdate();
			try {
				base.Assign(source);
				// Any other PropertiesBase subtype makes this null, so only the base part of such
				// a source is copied.
				ASPxRichEditFieldsSettings fieldsSettings = source as ASPxRichEditFieldsSettings;
				if (fieldsSettings != null) {
					this.UpdateFieldsBeforePrint = fieldsSettings.UpdateFieldsBeforePrint;
					this.UpdateFieldsOnPaste = fieldsSettings.UpdateFieldsOnPaste;
				}
			} finally {
				EndUpdate();
			}
		}
	}
}
