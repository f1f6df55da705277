/*
 * Keeps bookmark options for the rich edit control in its own RichEditOptionsStateManager. Each
 * overridden property reads and writes through that manager under a string key, passing the same
 * default to the getter and the setter. Several properties are hidden from browsing and designer
 * serialization but still hold values. Assign calls the base copy first. Then, only when the
 * source is another instance of this class, it copies values through the setters so they land in
 * this instance's manager.
 */
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Linq;
using DevExpress.Web.ASPxRichEdit.Internal;
using DevExpress.XtraRichEdit;
using System.Drawing;
using DevExpress.Utils.Controls;

namespace DevExpress.Web.ASPxRichEdit {
	public class ASPxRichEditBookmarkSettings : BookmarkOptions, ISettingsWithExternalStateManager {
		/// <summary>
		/// One manager per instance. It is the only storage these overrides use, and code outside
		/// the class can reach it only through the interface property below.
		/// </summary>
		readonly RichEditOptionsStateManager stateManager = new RichEditOptionsStateManager();
		RichEditOptionsStateManager ISettingsWithExternalStateManager.StateManager { get { return stateManager; } }
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override ConflictNameAction ConflictNameResolution {
			get { return stateManager.GetPropertyValue<ConflictNameAction>("ConflictNameResolution", ConflictNameAction.Skip); }
			set { stateManager.SetPropertyValue<ConflictNameAction>("ConflictNameResolution", ConflictNameAction.Skip, value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("MeanBookmarkOptionsDisplayBookmarksInPdfNavigationPane"), DefaultValue(PdfBookmarkDisplayMode.None)]
		public override PdfBookmarkDisplayMode DisplayBookmarksInPdfNavigationPane {
			get { return stateManager.GetPropertyValue<PdfBookmarkDisplayMode>("DisplayBookmarksInPdfNavigationPane", PdfBookmarkDisplayMode.None); }
			set { stateManager.SetPropertyValue<PdfBookmarkDisplayMode>("DisplayBookmarksInPdfNavigationPane", PdfBookmarkDisplayMode.None, value); }
		}
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override bool DisplayUnreferencedPdfBookmarks {
			get { return stateManager.GetPropertyValue<bool>("DisplayUnreferencedPdfBookmarks", false); }
			set { stateManager.SetPropertyValue<bool>("DisplayUnreferencedPdfBookmarks", false, value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("ASPxRichEditBookmarkSettingsColor")]
		public override Color Color {
			// Its default is the inherited defaultColor member, not a constant, and unlike the
			// enum properties it has no DefaultValue attribute.
			get { return stateManager.GetPropertyValue<Color>("Color", defaultColor); }
			set { stateManager.SetPropertyValue<Color>("Color", defaultColor, value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("ASPxRichEditBookmarkSettingsVisibility"), DefaultValue(RichEditBookmarkVisibility.Auto)]
		public override RichEditBookmarkVisibility Visibility {
			get { return stateManager.GetPropertyValue<RichEditBookmarkVisibility>("Visibility", RichEditBookmarkVisibility.Auto); }
			set { stateManager.SetPropertyValue<RichEditBookmarkVisibility>("Visibility", RichEditBookmarkVisibility.Auto, value); }
		}
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override bool CaseSensitiveNames {
			// The default here is true, the only boolean property in this class that starts out
			// set; getter and setter must keep passing the same default.
			get { return stateManager.GetPropertyValue<bool>("CaseSensitiveNames", true); }
			set { stateManager.SetPropertyValue<bool>("CaseSensitiveNames", true, value); }
		}
		/// <summary>
		/// A source of another BaseOptions type is copied only as far as base.Assign goes, because
		/// the cast yields null and the block is skipped.
		/// </summary>
		public override void Assign(BaseOptions options) {
			base.Assign(options);
			ASPxRichEditBookmarkSettings bookmarkSettings = options as ASPxRichEditBookmarkSettings;
			if (bookmarkSettings != null) {
				Color = bookmarkSettings.Color;
				Visibility = bookmarkSettings.Visibility;
				ConflictNameResolution = bookmarkSettings.ConflictNameResolution;
				DisplayBookmarksInPdfNavigationPane = bookmarkSettings.DisplayBookmarksInPdfNavigationPane;
				CaseSensitiveNames = bookmarkSettings.CaseSensitiveNames;
			}
		}
	}
}
