/*
 * Event argument types for editors created in a tree list. Both search panel variants pass no
 * column and a null fourth argument to the grid base types. The column editor variant passes its
 * data column and narrows Column to TreeListDataColumn.
 */
using DevExpress.Web.Internal;
namespace DevExpress.Web.ASPxTreeList {
	using DevExpress.Web;
	
	public class ASPxTreeListSearchPanelEditorCreateEventArgs : ASPxGridEditorCreateEventArgs {
		public ASPxTreeListSearchPanelEditorCreateEventArgs(EditPropertiesBase editorProperties, object value)
			: base(null, -1, editorProperties, null, value) {
		}
	}
	public class ASPxTreeListSearchPanelEditorEventArgs : ASPxGridEditorEventArgs {
		public ASPxTreeListSearchPanelEditorEventArgs(ASPxEditBase editor, object value)
			: base(null, 1, editor, null, value) {
		}
	}
	public class ASPxTreeListEditorCreateEventArgs : ASPxGridEditorCreateEventArgs {
		public ASPxTreeListEditorCreateEventArgs(TreeListDataColumn column, EditPropertiesBase editorProperties, object value)
			: base(column, -1, editorProperties, null, value) { }
		/// <summary>
		/// Yields null when the base column is not a TreeListDataColumn, because the cast uses
		/// "as".
		/// </summary>
		public new TreeListDataColumn Column { get { return base.Column as TreeListDataColumn; } }
	}
}
