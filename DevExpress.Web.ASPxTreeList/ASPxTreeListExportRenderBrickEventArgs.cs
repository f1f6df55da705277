/*
 * Holds the data for one exported tree-list cell, letting an event handler change its text, value,
 * format strings, link and image. Node key, row kind and column are read-only, and the style is a
 * new BrickStyle built from the one passed in.
 */
using System;
using DevExpress.XtraPrinting;
namespace DevExpress.Web.ASPxTreeList {
	using DevExpress.Web;
	using System.ComponentModel;
	public class ASPxTreeListExportRenderBrickEventArgs : EventArgs {
		private string nodeKey;
		private BrickStyle brickStyle;
		private TreeListRowKind rowKind;
		private TreeListDataColumn column;
		private string text;
		private object value;
		private string formatString;
		private string url;
		internal ASPxTreeListExportRenderBrickEventArgs(string nodeKey, string text, object value, string url, TreeListDataColumn column, BrickStyle brickStyle, TreeListRowKind rowKind, byte[] imageValue) {
			this.nodeKey = nodeKey;
			this.text = text;
			this.value = value;
			this.formatString = string.Empty;
			// Header cells keep an empty format string, and so does any cell with no column; other
			// cells take the column editor's display format. For example, a data cell in a column
			// whose DisplayFormatString is "{0:c}" gets "{0:c}".
			if(column != null && rowKind != TreeListRowKind.Header)
				this.formatString = column.PropertiesEdit.DisplayFormatString;
			this.url = url;
			this.column = column;
			this.brickStyle = new BrickStyle(brickStyle);
			this.rowKind = rowKind;
			this.ImageValue = imageValue;
			// Starts empty and is kept apart from TextValueFormatString, which may already hold
			// the column format.
			this.XlsxFormatString = string.Empty;
		}
		public string NodeKey { get { return nodeKey; } }
		public TreeListRowKind RowKind { get { return rowKind; } }
		public string Text { get { return text; } set { text = value; } }
		public object TextValue { get { return this.value; } set { this.value = value; } }
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public string TextValueFormatString { get { return formatString; } set { formatString = value; } }
		public string Url { get { return this.url; } set { this.url = value; } }
		public TreeListDataColumn Column { get { return column; } }
		public BrickStyle BrickStyle { get { return brickStyle; } }
		public byte[] ImageValue { get; set; }
		public string XlsxFormatString { get; set; }
	}
}
