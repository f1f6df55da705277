/*
 * Keeps one print-mode setting in the base class's property storage, with ServerPdf as the
 * default. Assign copies it from another instance of the same type inside a BeginUpdate/EndUpdate
 * pair whose EndUpdate runs in a finally block.
 */
using DevExpress.Web.ASPxRichEdit.Internal;
using System.ComponentModel;
using System.ComponentModel.Design;
using DevExpress.Utils.Controls;

namespace DevExpress.Web.ASPxRichEdit {
	public class ASPxRichEditPrintingSettings : ASPxRichEditSettingsBase {
		[DevExpressUtilsLocalizedDescription("ASPxRichEditPrintingSettingsPrintMode"),
		LocalizableAttribute(false),
		AutoFormatDisable,
		NotifyParentProperty(true),
		DefaultValue(PrintMode.ServerPdf)]
		public PrintMode PrintMode {
			get { return GetEnumProperty<PrintMode>("PrintMode", PrintMode.ServerPdf); }
			set { SetEnumProperty("PrintMode", PrintMode.ServerPdf, value); }
		}
		public override void Assign(PropertiesBase source) {
			BeginUpdate();
			try {
				base.Assign(source);
				ASPxRichEditPrintingSettings printingSettings = source as ASPxRichEditPrintingSettings;
				// Source types other than this class leave PrintMode unchanged.
				if (printingSettings != null) {
					this.PrintMode = printingSettings.PrintMode;
				}
			} finally {
				EndUpdate();
			}
		}
	}
}
