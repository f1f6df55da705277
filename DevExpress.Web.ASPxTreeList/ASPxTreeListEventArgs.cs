/*
 * Event argument types passed to tree list event handlers. Most wrap a node, key, row, cell or
 * column given at construction and expose it read-only. Settable members such as Result, Value,
 * IsFit, Children, ErrorText, DisplayText, EncodeHtml, Visible, Enabled, Handled and NodeError
 * carry a handler's answer back to the code that raised the event. Row and cell arguments read
 * their data through the wrapped object each time they are accessed, so the values match that
 * object at read time. The header filter and editor arguments derive from shared grid types and
 * re-declare Column as TreeListDataColumn.
 */
using System;
using DevExpress.Web;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Web.UI.WebControls;
using DevExpress.Web.Internal;
using DevExpress.Web.ASPxTreeList.Internal;
using DevExpress.Utils;
namespace DevExpress.Web.ASPxTreeList {
	public class TreeListNodeEventArgs : EventArgs {
		TreeListNode node;
		public TreeListNodeEventArgs(TreeListNode node) {
			this.node = node;
		}
		public TreeListNode Node { get { return node; } }
	}
	public class TreeListCustomCallbackEventArgs : EventArgs {
		string argument;
		public TreeListCustomCallbackEventArgs(string argument) {
			this.argument = argument;
		}
		public string Argument { get { return argument; } }
	}
	public class TreeListCustomButtonCallbackEventArgs : EventArgs {
		internal TreeListCustomButtonCallbackEventArgs(string nodeKey, int buttonIndex, string buttonId) {
			this.NodeKey = nodeKey;
			this.ButtonIndex = buttonIndex;
			this.ButtonID = buttonId;
		}
		public string NodeKey { get; }
		public string ButtonID { get; }
		public int ButtonIndex { get; }
	}
	public class TreeListCustomDataCallbackEventArgs : TreeListCustomCallbackEventArgs {
		object result;
		public TreeListCustomDataCallbackEventArgs(string argument) : base(argument) {
			// Result starts as an empty string, so if no handler assigns it, the value read back
			// is an empty string rather than null.
			this.result = string.Empty;
		}
		public object Result {
			get { return result; }
			set { result = value; }
		}
	}
	public class TreeListCustomUnboundColumnDataEventArgs: TreeListNodeEventArgs {
		public TreeListCustomUnboundColumnDataEventArgs(TreeListNode node, TreeListDataColumn column, object value)
			: base(node) {
			Column = column;
			Value = value;
		}
		public TreeListDataColumn Column { get; private set; }
		/// <summary>
		/// Value is settable, so a handler can replace the value passed to the constructor.
		/// </summary>
		public object Value { get; set; }
	}
	public class TreeListCustomFilterNodeEventArgs : TreeListNodeEventArgs {
		public TreeListCustomFilterNodeEventArgs(TreeListNode node, bool isFit)
			: base(node) {
			IsFit = isFit;
		}
		/// <summary>
		/// IsFit starts with the result the caller passed in, and a handler may overwrite it.
		/// </summary>
		public bool IsFit { get; set; }
	}
	public class TreeListHtmlRowEventArgs : EventArgs {
		TreeListDataRowBase row;
		internal TreeListHtmlRowEventArgs(TreeListDataRowBase row) {
			this.row = row;
		}
		/// <summary>
		/// Returns the wrapped row object itself, upcast to TableRow. Any change a handler makes to
		/// it affects that same row object.
		/// </summary>
		public TableRow Row { get { return this.row; } }
		public TreeListRowKind RowKind { get { return row.Kind; } }
		/// <summary>
		/// NodeKey and GetValue read through the row's RowInfo at call time instead of storing a
		/// copy.
		/// </summary>
		public string NodeKey { get { return RowInfo.NodeKey; } }
		public int Level { get { return row.Level; } }
		protected TreeListRowInfo RowInfo { get { return row.RowInfo; } }
		public object GetValue(string fieldName) { return RowInfo.GetValue(fieldName); }
	}
	public class TreeListHtmlCommandCellEventArgs : EventArgs {
		TreeListCommandCellBase cell;
		internal TreeListHtmlCommandCellEventArgs(TreeListCommandCellBase cell) {
			this.cell = cell;
		}
		public System.Web.UI.WebControls.TableCell Cell { get { return this.cell; } }
		public TreeListCommandColumn Column { get { return this.cell.Column; } }
		/// <summary>
		/// Returns null when the cell carries no RowInfo, instead of dereferencing it.
		/// </summary>
		public string NodeKey { get { return this.cell.RowInfo == null ? null : this.cell.RowInfo.NodeKey; } }
		public int Level { get { return this.cell.Level; } }
	}
	public class TreeListVirtualModeCreateChildrenEventArgs : EventArgs {
		object nodeObject;
		System.Collections.IList children;
		public TreeListVirtualModeCreateChildrenEventArgs(object nodeObject) {
			this.nodeObject = nodeObject;
		}
		public object NodeObject { get { return nodeObject; } }
		/// <summary>
		/// Children is null until a handler assigns a list.
		/// </summary>
		public System.Collections.IList Children {
			get { return children; }
			set { children = value; }
		}
	}
	public class TreeListCustomJSPropertiesEventArgs : CustomJSPropertiesEventArgs {
		public TreeListCustomJSPropertiesEventArgs() {
		}
		public TreeListCustomJSPropertiesEventArgs(Dictionary<string, object> properties)
			: base(properties) {
		}
	}
	/// <summary>
	/// Cancel is inherited from CancelEventArgs and starts false. A handler sets it to true to ask
	/// for the editing step to be cancelled.
	/// </summary>
	public class TreeListNodeEditingEventArgs : CancelEventArgs {
		private string nodeKey;
		public TreeListNodeEditingEventArgs(string nodeKey) {
			this.nodeKey = nodeKey;
		}
		public string NodeKey { get { return nodeKey; } }
	}
	/// <summary>
	/// The caller fills Keys, OldValues and NewValues, which all start empty. A handler reports
	/// problems through NodeError (node-wide), Errors (per field name) or EditorPropertiesErrors,
	/// and HasErrors combines all three.
	/// </summary>
	public class TreeListNodeValidationEventArgs : EventArgs {
		private bool isNew;
		private System.Collections.Specialized.OrderedDictionary keys;
		private System.Collections.Specialized.OrderedDictionary oldValues;
		private System.Collections.Specialized.OrderedDictionary values;
		private string nodeError;
		private Dictionary<string, string> errors;
		public TreeListNodeValidationEventArgs(bool isNew) {
			this.isNew = isNew;
			this.keys = new System.Collections.Specialized.OrderedDictionary();
			this.oldValues = new System.Collections.Specialized.OrderedDictionary();
			this.values = new System.Collections.Specialized.OrderedDictionary();
			this.nodeError = string.Empty;
			this.errors = new Dictionary<string, string>();
			EditorPropertiesErrors = new Dictionary<string, string>();
		}
		public bool IsNewNode { get { return this.isNew; } }
		public System.Collections.Specialized.OrderedDictionary Keys { get { return this.keys; } }
		public System.Collections.Specialized.OrderedDictionary OldValues { get { return this.oldValues; } }
		public System.Collections.Specialized.OrderedDictionary NewValues { get { return this.values; } }
		public string NodeError {
			get { return this.nodeError; }
			set { this.nodeError = value; }
		}
		public Dictionary<string, string> Errors { get { return this.errors; } }
		public Dictionary<string, string> EditorPropertiesErrors { get; private set; }
		public bool HasErrors {
			get {
				// True if any of the three error sources is non-empty. For example, NodeError ""
				// with both dictionaries empty gives false, while a single entry in Errors gives
				// true.
				return !string.IsNullOrEmpty(NodeError) || Errors.Count > 0 || EditorPropertiesErrors.Count > 0;
			}
		}
		/// <summary>
		/// Replaces the whole EditorPropertiesErrors dictionary rather than merging into it.
		/// Entries are keyed by each column's FieldName, and ToDictionary throws ArgumentException
		/// if two columns share a FieldName.
		/// </summary>
		protected internal void SetEditorPropertiesErrors(Dictionary<IWebGridDataColumnBase, string> errors) {
			EditorPropertiesErrors = errors.ToDictionary(e => e.Key.FieldName, e => e.Value);
		}
	}
	public class TreeListCustomErrorTextEventArgs : EventArgs {
		private Exception exception;
		private string errorText;
		public TreeListCustomErrorTextEventArgs(Exception exception, string errorText) {
			this.exception = exception;
			this.errorText = errorText;
		}
		public Exception Exception { get { return this.exception; } }
		/// <summary>
		/// Settable, so a handler can replace the text reported for Exception.
		/// </summary>
		public string ErrorText {
			get { return this.errorText; }
			set { this.errorText = value; }
		}
	}
	public class TreeListColumnDisplayTextEventArgs: EventArgs {
		const bool DefaultEncodeHtml = true;
		public TreeListColumnDisplayTextEventArgs(TreeListDataColumn column, string nodeKey, object value) {
			Value = value;
			Column = column;
			NodeKey = nodeKey;
			// EncodeHtml is computed once here and a handler may override it afterwards. Column
			// must be assigned before this call because TreeList reads Column.TreeList.
			EncodeHtml = CalcEncodeHtml();
		}
		protected ASPxTreeList TreeList { get { return Column.TreeList; } }
		public TreeListDataColumn Column { get; private set; }
		public object NodeKey { get; private set; }
		public string DisplayText { get; set; }
		public object Value { get; private set; }
		public bool EncodeHtml { get; set; }
		/// <summary>
		/// Returns true when there is no tree list or no edit properties, and false while the tree
		/// list is exporting. Otherwise it uses the column's PropertiesEdit.EncodeHtml, so a column
		/// whose editor has EncodeHtml false yields false.
		/// </summary>
		virtual protected bool CalcEncodeHtml() {
			if(TreeList == null || Column == null || Column.PropertiesEdit == null) return DefaultEncodeHtml;
			if(TreeList.IsExported) return false;
			return Column.PropertiesEdit.EncodeHtml;
		}
	}
	public class TreeListEditingOperationEventArgs : EventArgs {
		private TreeListEditingOperation operation;
		public TreeListEditingOperationEventArgs(TreeListEditingOperation operation) {
			this.operation = operation;
		}
		public TreeListEditingOperation Operation { get { return operation; } }
	}
	public class TreeListCommandColumnButtonEventArgs : EventArgs {
		private TreeListCommandColumn column;
		private string nodeKey;
		private TreeListCommandColumnButtonType buttonType;
		private int customButtonIndex;
		private DefaultBoolean visible;
		private DefaultBoolean enabled;
		internal TreeListCommandColumnButtonEventArgs(TreeListCommandColumn column, string nodeKey, TreeListCommandColumnButtonType buttonType,
				int customButtonIndex, TreeListRowInfo rowInfo) {
			this.column = column;
			this.nodeKey = nodeKey;
			this.buttonType = buttonType;
			this.customButtonIndex = customButtonIndex;
			// Visible and Enabled start at DefaultBoolean.Default, which stays distinct from an
			// explicit True or False that a handler assigns.
			this.visible = DefaultBoolean.Default;
			this.enabled = DefaultBoolean.Default;
			this.RowInfo = rowInfo;
		}
		public TreeListCommandColumn CommandColumn { get { return column; } }
		public string NodeKey { get { return nodeKey; } }
		public TreeListCommandColumnButtonType ButtonType { get { return buttonType; } }
		public int CustomButtonIndex { get { return customButtonIndex; } }
		public DefaultBoolean Visible {
			get { return visible; }
			set { visible = value; }
		}
		public DefaultBoolean Enabled {
			get { return enabled; }
			set { enabled = value; }
		}
		TreeListRowInfo RowInfo { get; set; }
		/// <summary>
		/// Returns null when no row info was supplied; otherwise it reads the field from that row.
		/// </summary>
		public object GetValue(string fieldName) {
			if(RowInfo == null) return null;
			return RowInfo.GetValue(fieldName);
		}
	}	
	public class TreeListToolbarItemClickEventArgs : EventArgs {
		public TreeListToolbarItemClickEventArgs(TreeListToolbarItem item) {
			Item = item;
		}
		public TreeListToolbarItem Item { get; private set; }
		/// <summary>
		/// Handled starts false.
		/// </summary>
		public bool Handled { get; set; }
	}
	public class ASPxTreeListBeforeHeaderFilterFillItemsEventArgs : ASPxGridBeforeHeaderFilterFillItemsEventArgs {
		public ASPxTreeListBeforeHeaderFilterFillItemsEventArgs(IWebGridDataColumnBase column)
			: base(column) {
		}
		/// <summary>
		/// The "as" cast yields null if the base column is not a TreeListDataColumn. The same
		/// pattern is used in the three classes below.
		/// </summary>
		public new TreeListDataColumn Column { get { return base.Column as TreeListDataColumn; } }
	}
	public class ASPxTreeListHeaderFilterEventArgs : ASPxGridHeaderFilterEventArgs {
		public ASPxTreeListHeaderFilterEventArgs(TreeListDataColumn column, GridHeaderFilterValues values)
			: base(column, values) {
		}
		public new TreeListDataColumn Column { get { return base.Column as TreeListDataColumn; } }
	}
	public class ASPxTreeListHeaderFilterEditorInitializeEventArgs : ASPxGridHeaderFilterEditorInitializeEventArgs {
		public ASPxTreeListHeaderFilterEditorInitializeEventArgs(TreeListDataColumn column, ASPxEditBase editor, GridHeaderFilterEditorType editorType)
			: base(column, editor, editorType) {
		}
		public new TreeListDataColumn Column { get { return base.Column as TreeListDataColumn; } }
	}
	public class ASPxTreeListEditorEventArgs : ASPxGridEditorEventArgs {
		public ASPxTreeListEditorEventArgs(TreeListDataColumn column, ASPxEditBase editor, object keyValue, object value)
			: base(column, -1, editor, keyValue, value) {
		}
		public new TreeListDataColumn Column { get { return base.Column as TreeListDataColumn; } }
		public new object KeyValue { get { return base.KeyValue; } }
	}
}
