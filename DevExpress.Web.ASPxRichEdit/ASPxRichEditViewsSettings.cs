/*
 * Holds view options for the rich edit control. A ViewType enum is kept in the base class's
 * property storage with PrintLayout as the default. A nested simple-view settings object is
 * created in the constructor and exposed read-only. Assign copies the view type, then delegates to
 * the nested object's Assign inside a BeginUpdate/EndUpdate pair closed in a finally block.
 * GetStateManagedObjects lists the nested object so its state is handled together with this one.
 */
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Web.UI;
using DevExpress.Utils.Controls;
using DevExpress.Web.ASPxRichEdit.Internal;

using Str = DevExpress.XtraRichEdit.Localization.StringId;

namespace DevExpress.Web.ASPxRichEdit {
	public class ASPxRichEditViewsSettings : ASPxRichEditSettingsBase {
		ASPxRichEditSimpleViewSettings simpleViewSettings;
		public ASPxRichEditViewsSettings()
			: base() {
			this.simpleViewSettings = new ASPxRichEditSimpleViewSettings();
		}
		[DevExpressXtraRichEditLocalizedDescription("ASPxRichEditViewsSettingsViewType"),
		LocalizableAttribute(false),
		AutoFormatDisable,
		NotifyParentProperty(true),
		DefaultValue(RichEditViewType.PrintLayout)]
		public RichEditViewType ViewType {
			get { return GetEnumProperty<RichEditViewType>("ViewType", RichEditViewType.PrintLayout); }
			set { SetEnumProperty("ViewType", RichEditViewType.PrintLayout, value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("ASPxRichEditViewsSettingsSimpleView"),
		PersistenceMode(PersistenceMode.InnerProperty),
		MergableProperty(false),
		NotifyParentProperty(true),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		AutoFormatDisable]
		public ASPxRichEditSimpleViewSettings SimpleView { get { return simpleViewSettings; } }
		public override void Assign(PropertiesBase source) {
			BeginUpdate();
			try {
				base.Assign(source);
				ASPxRichEditViewsSettings options = source as ASPxRichEditViewsSettings;
				if (options != null) {
					this.ViewType = options.ViewType;
					// Delegates rather than replacing the reference, so the object returned by
					// SimpleView stays the same after Assign.
					this.SimpleView.Assign(options.SimpleView);
				}
			} finally {
				EndUpdate();
			}
		}
		protected override IStateManager[] GetStateManagedObjects() {
			return new IStateManager[] { SimpleView };
		}
	}
}
