/*
 * Stores range-permission display options (bracket colour, visibility and two highlight colours)
 * in a private RichEditOptionsStateManager instead of the base class's storage. That manager is
 * exposed only through the explicit ISettingsWithExternalStateManager implementation. Every
 * override reads and writes through the manager under a string key and passes the same default to
 * both calls. Assign runs the base copy, then, for a source of this same type, copies the four
 * values through the setters into this instance's manager.
 */
using System.ComponentModel;
using System.ComponentModel.Design;
using DevExpress.Web.ASPxRichEdit.Internal;
using DevExpress.XtraRichEdit;
using System.Drawing;
using DevExpress.Utils.Controls;

namespace DevExpress.Web.ASPxRichEdit {
	public class ASPxRichEditRangePermissionSettings : RangePermissionOptions, ISettingsWithExternalStateManager {
		readonly RichEditOptionsStateManager stateManager = new RichEditOptionsStateManager();
		RichEditOptionsStateManager ISettingsWithExternalStateManager.StateManager { get { return stateManager; } }
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override System.Drawing.Color BracketsColor {
			// The default is produced by calling RangePermissionOptions.GetColor() on each get and
			// set, not read from a stored field.
			get { return stateManager.GetPropertyValue<Color>("BracketsColor", RangePermissionOptions.GetColor()); }
			set { stateManager.SetPropertyValue<Color>("BracketsColor", RangePermissionOptions.GetColor(), value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("ASPxRangePermissionOptionsVisibility"), DefaultValue(RichEditBookmarkVisibility.Auto)]
		public override RichEditRangePermissionVisibility Visibility {
			get { return stateManager.GetPropertyValue<RichEditRangePermissionVisibility>("Visibility", RichEditRangePermissionVisibility.Auto); }
			set { stateManager.SetPropertyValue<RichEditRangePermissionVisibility>("Visibility", RichEditRangePermissionVisibility.Auto, value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("ASPxRangePermissionOptionsHighlightBracketsColor")]
		public override Color HighlightBracketsColor {
			// Both highlight colours take their defaults from inherited members and carry no
			// DefaultValue attribute; Visibility is the only property here with one.
			get { return stateManager.GetPropertyValue<Color>("HighlightBracketsColor", defaultHighlightBracketsColor); }
			set { stateManager.SetPropertyValue<Color>("HighlightBracketsColor", defaultHighlightBracketsColor, value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("ASPxRangePermissionOptionsHighlightColor")]
		public override Color HighlightColor {
			get { return stateManager.GetPropertyValue<Color>("HighlightColor", defaultHighlightColor); }
			set { stateManager.SetPropertyValue<Color>("HighlightColor", defaultHighlightColor, value); }
		}
		public override void Assign(BaseOptions options) {
			base.Assign(options);
			ASPxRichEditRangePermissionSettings authenticationSettings = options as ASPxRichEditRangePermissionSettings;
			if (authenticationSettings != null) {
				BracketsColor = authenticationSettings.BracketsColor;
				Visibility = authenticationSettings.Visibility;
				HighlightBracketsColor = authenticationSettings.HighlightBracketsColor;
				HighlightColor = authenticationSettings.HighlightColor;
			}
		}
	}
}
