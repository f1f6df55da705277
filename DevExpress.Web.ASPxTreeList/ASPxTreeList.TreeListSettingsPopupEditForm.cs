/*
 * Configures the popup window that hosts the tree list's edit form, building on the grid popup
 * settings. This class keeps three values in the keyed property store: dragging, the ID of the
 * associated element, and the caption, whose default comes from the tree list localizer. The
 * sizing, header, modal, escape, resize, alignment and offset members only forward to the base
 * class. Redeclaring them lets each carry its own DefaultValue and Description attributes. Assign
 * copies the base values and then the three local ones inside a BeginUpdate/EndUpdate pair.
 */
using System;
using System.ComponentModel;
using DevExpress.Web;
using System.Web.UI.WebControls;
using System.Drawing.Design;
using DevExpress.Web.ASPxTreeList.Localization;
using System.Web.UI;

namespace DevExpress.Web.ASPxTreeList {
	public class TreeListSettingsPopupEditForm : GridEditFormPopupSettings {
		public TreeListSettingsPopupEditForm(IPropertiesOwner treeList)
			: base(treeList) {
		}
		[
		DefaultValue(true), NotifyParentProperty(true),
		Description("Gets or sets a value specifying whether a popup edit form can be dragged by end users.")
		]
		public bool AllowDragging {
			// Stored under "AllowDragging" with true as fallback, so a new instance allows
			// dragging.
			get { return GetBoolProperty("AllowDragging", true); }
			set {
				// The equality check prevents a Changed notification when the same value is
				// assigned again.
				if(value == AllowDragging) return;
				SetBoolProperty("AllowDragging", true, value);
				Changed();
			}
		}
		[
		DefaultValue(""), NotifyParentProperty(true), Localizable(false),
		Description("Gets or sets the ID of a web control or HTML element with which the popup edit form is associated.")
		]
		public string PopupElementID {
			get { return GetStringProperty("PopupElementID", String.Empty); }
			// The setter writes straight to the store and, unlike AllowDragging, makes no Changed
			// call of its own.
			set { SetStringProperty("PopupElementID", String.Empty, value); }
		}
		[
		DefaultValue("Edit Form"), NotifyParentProperty(true), Localizable(true),
		Description("Gets or sets the Popup Edit Form‘s caption.")
		]
		public string Caption {
			// The fallback is the localized PopupEditFormCaption string, looked up on every read,
			// so an unset caption follows the active localization. The DefaultValue("Edit Form")
			// attribute is a fixed literal and does not change with it.
			get { return GetStringProperty("Caption", ASPxTreeListLocalizer.GetString(ASPxTreeListStringId.PopupEditFormCaption)); }
			// Getter and setter pass the same localized fallback expression to the store, so both
			// sides agree on what the default is.
			set { SetStringProperty("Caption", ASPxTreeListLocalizer.GetString(ASPxTreeListStringId.PopupEditFormCaption), value); }
		}
		[
		DefaultValue(typeof(Unit), ""), NotifyParentProperty(true),
		Description("Gets or sets the Popup Edit Form‘s width.")
		]
		public new Unit Width {
			// Forwards to base.Width; this class keeps no width value of its own.
			get { return base.Width; }
			set { base.Width = value; }
		}
		[
		DefaultValue(typeof(Unit), ""), NotifyParentProperty(true),
		Description("Gets or sets the Popup Edit Form‘s height.")
		]
		public new Unit Height {
			get { return base.Height; }
			set { base.Height = value; }
		}
		[
		DefaultValue(typeof(Unit), ""), NotifyParentProperty(true),
		Description("Gets or sets the minimum width of edit form‘s popup window.")
		]
		public new Unit MinWidth {
			get { return base.MinWidth; }
			set { base.MinWidth = value; }
		}
		[
		DefaultValue(typeof(Unit), ""), NotifyParentProperty(true),
		Description("Gets or sets the minimum height of the edit form‘s popup window.")
		]
		public new Unit MinHeight {
			get { return base.MinHeight; }
			set { base.MinHeight = value; }
		}
		[
		DefaultValue(true), NotifyParentProperty(true),
		Description("Gets or sets whether the Popup Edit Form‘s header is displayed.")
		]
		public new bool ShowHeader {
			get { return base.ShowHeader; }
			set { base.ShowHeader = value; }
		}
		[
		DefaultValue(false), NotifyParentProperty(true),
		Description("Gets or sets whether the Popup Edit Form is displayed as a modal dialog.")
		]
		public new bool Modal {
			get { return base.Modal; }
			set { base.Modal = value; }
		}
		[
		DefaultValue(AutoBoolean.Auto), NotifyParentProperty(true),
		Description("Gets or sets a value specifying whether a popup edit form is closed when an end-user presses the ESC key.")
		]
		public new AutoBoolean CloseOnEscape {
			get { return base.CloseOnEscape; }
			set { base.CloseOnEscape = value; }
		}
		[
		DefaultValue(false), NotifyParentProperty(true),
		Description("Gets or sets whether an end-user can resize the Popup Edit Form.")
		]
		public new bool AllowResize {
			get { return base.AllowResize; }
			set { base.AllowResize = value; }
		}
		[
		DefaultValue(PopupHorizontalAlign.RightSides), NotifyParentProperty(true),
		Description("Gets or sets the popup edit form’s horizontal alignment.")
		]
		public new PopupHorizontalAlign HorizontalAlign {
			get { return base.HorizontalAlign; }
			set { base.HorizontalAlign = value; }
		}
		[
		DefaultValue(PopupVerticalAlign.Below), NotifyParentProperty(true),
		Description("Gets or sets the popup edit form’s vertical alignment.")
		]
		public new PopupVerticalAlign VerticalAlign {
			get { return base.VerticalAlign; }
			set { base.VerticalAlign = value; }
		}
		[
		DefaultValue(0), NotifyParentProperty(true),
		Description("Gets or sets the offset from the left or right border of the Popup Edit Form‘s container.")
		]
		public new int HorizontalOffset {
			get { return base.HorizontalOffset; }
			set { base.HorizontalOffset = value; }
		}
		[
		DefaultValue(-1), NotifyParentProperty(true),
		Description("Gets or sets the Popup Edit Form‘s offset from the top or bottom border of the data row currently being edited.")
		]
		public new int VerticalOffset {
			// VerticalOffset declares a DefaultValue of -1, unlike HorizontalOffset's 0; a
			// DefaultValue attribute only informs designers and serialization, and the real
			// starting value comes from the base member.
			get { return base.VerticalOffset; }
			set { base.VerticalOffset = value; }
		}
		public override void Assign(PropertiesBase source) {
			// BeginUpdate groups the many setter calls of the copy, and the finally block makes
			// EndUpdate run even if base.Assign throws, so the pair always stays matched.
			BeginUpdate();
			try {
				base.Assign(source);
				// When source is another PropertiesBase type, the cast yields null and only the
				// base values are taken.
				TreeListSettingsPopupEditForm editFormSettings = source as TreeListSettingsPopupEditForm;
				if(editFormSettings != null) {
					// Only the three values this class stores itself are copied; the redeclared
					// members belong to the base class.
					Caption = editFormSettings.Caption;
					AllowDragging = editFormSettings.AllowDragging;
					PopupElementID = editFormSettings.PopupElementID;
				}
			} finally {
				EndUpdate();
			}
		}
	}
}
