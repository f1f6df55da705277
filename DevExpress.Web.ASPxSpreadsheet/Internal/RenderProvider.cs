/*
 * Builds div controls for the spreadsheet renderer and sizes them with inline pixel styles. Each
 * CreateDiv variant gets a div from RenderUtils, appends a CSS class, and writes rectangle values
 * as pixel styles. SetControlRect writes left, top, width and height, and SetControlSizes writes
 * only width and height. Both go through SetControlStyles, which calls AssignRectStyle once for
 * each requested style.
 */
namespace DevExpress.Web.ASPxSpreadsheet.Internal {
	using System.Collections;
	using System.Collections.Generic;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using DevExpress.Web.Internal;
	using System.Drawing;
	public static class RenderProvider {
		public static WebControl CreateDiv(Rectangle rect, string className) {
			var control = CreateDivCore();
			return SetControlRect(control, rect, className);
		}
		public static WebControl CreateDivWithSizesOnly(Rectangle rect, string className) {
			var control = CreateDivCore();
			return SetControlSizes(control, rect, className);
		}
		static WebControl CreateDivCore() {
			return RenderUtils.CreateDiv();
		}
		public static WebControl SetControlRect(WebControl control, Rectangle rect, string className) {
			return SetControlStyles(control, rect, className, new[] { HtmlTextWriterStyle.Left, HtmlTextWriterStyle.Top, HtmlTextWriterStyle.Width, HtmlTextWriterStyle.Height });
		}
		public static WebControl SetControlSizes(WebControl control, Rectangle rect, string className) {
			return SetControlStyles(control, rect, className, new[] { HtmlTextWriterStyle.Width, HtmlTextWriterStyle.Height });
		}
		static WebControl SetControlStyles(WebControl control, Rectangle rect, string className, IEnumerable<HtmlTextWriterStyle> rectStyles) {
			// The class is appended rather than replaced, so classes already on the control stay;
			// the separating space is added even when CssClass was empty.
			control.CssClass = control.CssClass + " " + className;
			foreach(var style in rectStyles) {
				AssignRectStyle(control, rect, style);
			}
			return control;
		}
		public static void AssignRectStyle(WebControl control, Rectangle rect, HtmlTextWriterStyle style) {
			// Each handled style maps to one rectangle member, and any other style gets 0px.
			// Example: Width with a 120×20 rect writes width:120px.
			int value = 0;
			switch(style) {
				case HtmlTextWriterStyle.Left:		value = rect.Left; break;
				case HtmlTextWriterStyle.Top:		value = rect.Top; break;
				case HtmlTextWriterStyle.Width:		value = rect.Width; break;
				case HtmlTextWriterStyle.Height:	value = rect.Height; break;
			}
			control.Style.Add(style, string.Format("{0}px", value));
		}
		/// <summary>
		/// Same as the four-style CreateDiv, with the border color set after the position and size
		/// styles.
		/// </summary>
		public static WebControl CreateDiv(Rectangle rect, string className, System.Drawing.Color color) {
			WebControl result = RenderProvider.CreateDiv(rect, className);
			result.BorderColor = color;
			return result;
		}
	}
}
