/*
 * Describes padding for the simple view. The settings object owns one padding object created in
 * its constructor and copies it by delegating to its Assign. It also lists that object in
 * GetStateManagedObjects so its state is handled with the outer one's. The padding object keeps
 * five integers by name in the base class's storage, all defaulting to 15, and setting All also
 * writes the four sides. Serialize turns the four sides into a Hashtable with lower-case keys.
 */
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Web.UI;
using DevExpress.Utils;
using DevExpress.Web.ASPxRichEdit.Internal;
using DevExpress.XtraRichEdit;

namespace DevExpress.Web.ASPxRichEdit {
	public class ASPxRichEditSimpleViewSettings : ASPxRichEditSettingsBase {
		ASPxRichEditSimpleViewPaddings paddings;
		public ASPxRichEditSimpleViewSettings() {
			this.paddings = new ASPxRichEditSimpleViewPaddings();
		}
		[DevExpressUtilsLocalizedDescription("SimpleViewSettingsPaddings"),
		PersistenceMode(PersistenceMode.InnerProperty),
		MergableProperty(false),
		NotifyParentProperty(true),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		AutoFormatDisable]
		public ASPxRichEditSimpleViewPaddings Paddings {
			get { return paddings; }
		}
		public override void Assign(PropertiesBase source) {
			base.Assign(source);
			ASPxRichEditSimpleViewSettings options = source as ASPxRichEditSimpleViewSettings;
			if (options != null) {
				this.Paddings.Assign(options.Paddings);
			}
		}
		protected override IStateManager[] GetStateManagedObjects() {
			return new IStateManager[] { Paddings };
		}
	}
	public class ASPxRichEditSimpleViewPaddings : ASPxRichEditSettingsBase {
		public ASPxRichEditSimpleViewPaddings() { }
		[DevExpressUtilsLocalizedDescription("SimpleViewSettingsPaddings_All"),
		AutoFormatDisable,
		NotifyParentProperty(true),
		DefaultValue(15)]
		public int All {
			get { return GetIntProperty("All", 15); }
			// Setting All stores it and then overwrites every side. Setting one side later does
			// not update All: All = 20 followed by Left = 5 leaves All at 20, with Left, Right,
			// Top and Bottom at 5, 20, 20 and 20.
			set {
				SetIntProperty("All", 15, value);
				Left = Right = Top = Bottom = value;
			}
		}
		[DevExpressUtilsLocalizedDescription("SimpleViewSettingsPaddings_Left"),
		AutoFormatDisable,
		NotifyParentProperty(true),
		DefaultValue(15)]
		public int Left {
			get { return GetIntProperty("Left", 15); }
			set { SetIntProperty("Left", 15, value); }
		}
		[DevExpressUtilsLocalizedDescription("SimpleViewSettingsPaddings_Right"),
		AutoFormatDisable,
		NotifyParentProperty(true),
		DefaultValue(15)]
		public int Right {
			get { return GetIntProperty("Right", 15); }
			set { SetIntProperty("Right", 15, value); }
		}
		[DevExpressUtilsLocalizedDescription("SimpleViewSettingsPaddings_Top"),
		AutoFormatDisable,
		NotifyParentProperty(true),
		DefaultValue(15)]
		public int Top {
			get { return GetIntProperty("Top", 15); }
			set { SetIntProperty("Top", 15, value); }
		}
		[DevExpressUtilsLocalizedDescription("SimpleViewSettingsPaddings_Bottom"),
		AutoFormatDisable,
		NotifyParentProperty(true),
		DefaultValue(15)]
		public int Bottom {
			get { return GetIntProperty("Bottom", 15); }
			set { SetIntProperty("Bottom", 15, value); }
		}
		public override void Assign(PropertiesBase source) {
			BeginUpdate();
			try {
				base.Assign(source);
				ASPxRichEditSimpleViewPaddings options = source as ASPxRichEditSimpleViewPaddings;
				if (options != null) {
					// All must be copied first, because its setter overwrites all four sides and
					// the following lines then restore each side from the source. A source with
					// All 15 and Left 8 therefore ends here with Left 8, not 15.
					this.All = options.All;
					this.Left = options.Left;
					this.Right = options.Right;
					this.Top = options.Top;
					this.Bottom = options.Bottom;
				}
			} finally {
				EndUpdate();
			}
		}
		/// <summary>
		/// Only the four sides go into the table, under the keys left, right, top and bottom; All
		/// is left out. With default paddings, each key holds 15.
		/// </summary>
		protected internal Hashtable Serialize() {
			Hashtable result = new Hashtable();
			result["left"] = this.Left;
			result["right"] = this.Right;
			result["top"] = this.Top;
			result["bottom"] = this.Bottom;
			return result;
		}
	}
}
