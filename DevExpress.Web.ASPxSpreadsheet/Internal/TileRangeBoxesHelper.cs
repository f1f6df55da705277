/*
 * Builds serializable per-cell data for a rendered spreadsheet tile. TileValuesHelper walks a
 * layout page's simple and complex text boxes and collects, under a "col|row" key, either a
 * CellValueInfo property hash or an in-place editor text. TextCellContainer, TextCell and LinkCell
 * emit short keys through GetNonDefaultProperties and leave out values that match defaults.
 * FillBoxContainer and TextBoxWrapperContainer hold size and position arrays and are attached to a
 * TextCellContainer as they are.
 */
namespace DevExpress.Web.ASPxSpreadsheet.Internal {
	using System;
	using System.Collections;
	using System.Drawing;
	using DevExpress.XtraSpreadsheet.Model;
	using DevExpress.XtraSpreadsheet.Layout;
	using System.Collections.Generic;
	using DevExpress.XtraSpreadsheet.Internal;
	using ModelCharts = DevExpress.XtraSpreadsheet.Model.Charts;
	public static class TileValuesHelper {
		public static Hashtable GetValues(DevExpress.XtraSpreadsheet.Layout.Page page) {
			Hashtable values = new Hashtable();
			// Complex boxes are processed after simple ones, so a complex box for the same cell
			// overwrites the simple box's entry.
			ProcessBoxes(page.Boxes, page, values, GetCellValue);
			ProcessBoxes(page.ComplexBoxes, page, values, GetCellValue);
			return values;
		}
		public static Hashtable GetEditingTexts(DevExpress.XtraSpreadsheet.Layout.Page page) {
			Hashtable values = new Hashtable();
			ProcessBoxes(page.Boxes, page, values, GetCellEditingText);
			ProcessBoxes(page.ComplexBoxes, page, values, GetCellEditingText);
			return values;
		}
		/// <summary>
		/// A box without a cell passes null to the callback, and a null result is skipped. Keys put
		/// the column first, so column 3, row 7 gives "3|7".
		/// </summary>
		static void ProcessBoxes(IEnumerable<CellTextBoxBase> textBoxes, DevExpress.XtraSpreadsheet.Layout.Page page, Hashtable hash, Func<ICell, object> getCellValueMethod) {
			foreach(CellTextBoxBase textBox in textBoxes) {
				CellPosition cellPosition = textBox.GetCellPosition(page);
				ICell cell = null;
				if(textBox.HasCell)
					cell = page.Sheet[cellPosition];
				object value = getCellValueMethod(cell);
				if(value != null) {
					hash[string.Format("{0}|{1}", cellPosition.Column, cellPosition.Row)] = value;
				}
			}
		}
		/// <summary>
		/// Never returns null, so every box gets an entry, even one that holds only the default
		/// type.
		/// </summary>
		static object GetCellValue(ICell cell) {
			CellValueInfo cellValue = new CellValueInfo(cell);
			return cellValue.GetNonDefaultProperties();
		}
		static object GetCellEditingText(ICell cell) {
			if(cell != null) {
				string editorText = DevExpress.XtraSpreadsheet.Internal.CellInplaceEditorHelper.CalculateEditorText(null, cell);
				// An editor text is kept only when it differs from the cell's displayed Text.
				if(!string.Equals(editorText, cell.Text)) {
					return editorText;
				}
			}
			return null;
		}
	}
	[Serializable]
	public class CellValueInfo {
		public string Text {
			get;
			private set;
		}
		public string Type {
			get;
			private set;
		}
		public string Value {
			get;
			private set;
		}
		public CellValueInfo () {
			// Starts with the name of VariantValueType's default member, which is kept when the
			// cell is null.
			Type = default(VariantValueType).ToString();
		}
		public CellValueInfo (ICell cell):this() {
			if(cell != null) {
				Type = cell.Value.Type.ToString();
				Text = cell.Text;
				// Value is filled only for date-time or numeric formats, using the invariant
				// culture so it does not depend on the server's culture. Dates are converted
				// through the workbook's DataContext.
				if(cell.ActualFormat.IsDateTime) {
					DateTime valueDate = cell.Value.ToDateTime((cell.Worksheet as InternalSheetBase).Workbook.DataContext);
					Value = valueDate.ToString(System.Globalization.CultureInfo.InvariantCulture);
				}
				else if(cell.ActualFormat.IsNumeric) {
					Value = cell.Value.NumericValue.ToString(System.Globalization.CultureInfo.InvariantCulture);
				}
			}
		}
		/// <summary>
		/// VT and T are always added, with T possibly null; V is added only when non-empty.
		/// </summary>
		public Hashtable GetNonDefaultProperties() {
			Hashtable hash = new Hashtable();
			hash["VT"] = Type;
			hash["T"] = Text;
			if(!string.IsNullOrEmpty(Value)) {
				hash["V"] = Value;
			}
			return hash;
		}
	}
	[Serializable]
	public class TextCellContainer {
		private SpreadsheetRenderHelper RenderHelper;
		public int[] Size {
			get;
			private set;
		}
		public int[] TilePosition {
			get;
			private set;
		}
		public int[] Position {
			get;
			private set;
		}
		public string FillColor {
			get;
			private set;
		}
		public Hashtable CE {
			get;
			private set;
		}
		public FillBoxContainer FB {
			get;
			private set;
		}
		public TextBoxWrapperContainer TW {
			get;
			private set;
		}
		/// <summary>
		/// Note the orders: TilePosition is [top, left] and Position is [row, column], and
		/// SetCellPosition keeps the row-first order.
		/// </summary>
		public TextCellContainer(SpreadsheetRenderHelper renderHelper, Rectangle rect, int colIndex, int rowIndex, string color) {
			RenderHelper = renderHelper;
			Size = new int[] { rect.Width, rect.Height };
			TilePosition = new int[] { rect.Top, rect.Left };
			Position = new int[] { rowIndex, colIndex };
			FillColor = color;
		}
		public TextCellContainer(SpreadsheetRenderHelper renderHelper, Rectangle rect, CellPosition cellPosition, string color) : this(renderHelper, rect, cellPosition.Column, cellPosition.Row, color) { }
		public void SetCellPosition(int colIndex, int rowIndex) {
			Position = new int[] { rowIndex, colIndex };
		}
		public void SetBackColor(string color) {
			FillColor = color;
		}
		public void SetTextCell(TextCell textCell) {
			CE = textCell.GetNonDefaultProperties();
		}
		public void SetFillBox(FillBoxContainer fillBoxContainer) {
			FB = fillBoxContainer;
		}
		public void SetTextBoxWrapper(TextBoxWrapperContainer textBoxWrapper) {
			TW = textBoxWrapper;
		}
		/// <summary>
		/// S is left out only when the width equals DefaultColumnWidth and the height equals
		/// DefaultRowHeight.
		/// </summary>
		public bool ShouldSerializeS() {
			return this.Size[0] != RenderHelper.DefaultColumnWidth || this.Size[1] != RenderHelper.DefaultRowHeight;
		}
		public Hashtable GetNonDefaultProperties() {
			Hashtable hash = new Hashtable();
			hash.Add("P", Position);
			if(ShouldSerializeS())
				hash.Add("S", Size);
			hash.Add("C", TilePosition);
			if(!string.IsNullOrEmpty(FillColor))
				hash.Add("BC", FillColor);
			if(CE != null)
				hash.Add("CE", CE);
			if(FB != null)
				hash.Add("FB", FB);
			if(TW != null)
				hash.Add("TW", TW);
			return hash;
		}
	}
	[Serializable]
	public class FillBoxContainer {
		public int[] S {
			get;
			private set;
		}
		public FillBoxContainer(Rectangle rect) {
			// The order is width, height, top, left.
			S = new int[] { rect.Width, rect.Height, rect.Top, rect.Left };
		}
	}
	[Serializable]
	public class TextBoxWrapperContainer {
		public int[] S {
			get;
			private set;
		}
		protected bool ShouldSerializeLeftPositon(int left) {
			return left != 2;
		}
		protected bool ShouldSerializeTopPositon(int top) {
			return top != 0;
		}
		/// <summary>
		/// The array grows only as needed. A top other than 0 gives [w, h, left, top]; top 0 with
		/// left other than 2 gives [w, h, left]; top 0 with left 2 gives [w, h]. For example, a
		/// 50×18 rect at left 5, top 0 yields [50, 18, 5].
		/// </summary>
		public TextBoxWrapperContainer(Rectangle rect) {
			if(ShouldSerializeTopPositon(rect.Top)) {
				S = new int[] { rect.Width, rect.Height, rect.Left, rect.Top };
			}
			else if(ShouldSerializeLeftPositon(rect.Left)) {
				S = new int[] { rect.Width, rect.Height, rect.Left };
			}
			else {
				S = new int[] { rect.Width, rect.Height };
			}
		}
	}
	[Serializable]
	public class TextCell {
		SpreadsheetRenderHelper RenderHelper { get; set; }
		public string T { get; private set; }
		public int[] S { get; private set; }
		public Hashtable ST { get; private set; }
		public int D { get; set; }
		public TextCell(SpreadsheetRenderHelper renderHelper, string text, int width, int height) {
			RenderHelper = renderHelper;
			T = text;
			S = new int[] { width, height };
		}
		public TextCell(SpreadsheetRenderHelper renderHelper, string text, Rectangle rect) {
			RenderHelper = renderHelper;
			T = text;
			S = new int[] { rect.Width, rect.Height };
		}
		public void SetCellStyle(CellStyle style) {
			ST = style.GetNonDefaultProperties();
		}
		public void SetCellIsDigital(bool isDigital) {
			D = isDigital ? 1 : 0;
		}
		public bool ShouldSerializeS() {
			// Unlike TextCellContainer, the width is compared with DefaultColumnWidth - 4. For
			// example, with defaults of 64 and 20, a 60×20 text cell omits S.
			return S[0] != RenderHelper.DefaultColumnWidth - 4 || S[1] != RenderHelper.DefaultRowHeight;
		}
		public bool ShouldSerializeT() {
			return !string.IsNullOrEmpty(T);
		}
		public bool ShouldSerializeD() {
			return D == 1;
		}
		public bool ShouldSerializeST() {
			return ST != null && ST.Count > 0;
		}
		/// <summary>
		/// Each key is added only when its ShouldSerialize check passes, so a default-size cell
		/// with empty text, no style and D of 0 yields an empty hash.
		/// </summary>
		public virtual Hashtable GetNonDefaultProperties() {
			Hashtable hash = new Hashtable();
			if(ShouldSerializeS())
				hash.Add("S", S);
			if(ShouldSerializeT())
				hash.Add("T", T);
			if(ShouldSerializeD())
				hash.Add("D", D);
			if(ShouldSerializeST())
				hash.Add("ST", ST);
			return hash;
		}
	}
	[Serializable]
	public class LinkCell : TextCell {
		public string[] L { get; private set; }
		public LinkCell(SpreadsheetRenderHelper renderHelper, string text, Rectangle rect)
			: base(renderHelper, text, rect) {
		}
		public void SetLinkProperties(string uri, string title, bool isBookmark) {
			// The URI and title are HTML-encoded, and the middle entry is "1" for a bookmark and
			// "0" otherwise.
			L = new string[] { System.Web.HttpUtility.HtmlEncode(uri), isBookmark ? "1" : "0", System.Web.HttpUtility.HtmlEncode(title) };
		}
		public override Hashtable GetNonDefaultProperties() {
			Hashtable hash = base.GetNonDefaultProperties();
			// L is added regardless of any check, so it holds null if SetLinkProperties was not
			// called.
			hash.Add("L", L);
			return hash;
		}
	}
}
