/*
 * Tree-list filter event arguments built on the grid base types; the auto-filter variant also
 * keeps the filtered column, which only its constructor sets.
 */
using DevExpress.Data.Filtering;
namespace DevExpress.Web.ASPxTreeList {
	public class ASPxTreeListOnClickRowFilterEventArgs : GridOnClickRowFilterEventArgs {
		public ASPxTreeListOnClickRowFilterEventArgs(GridViewAutoFilterEventKind kind) : base(kind) { }
	}
	public class ASPxTreeListAutoFilterEventArgs : GridAutoFilterEventArgs {
		public ASPxTreeListAutoFilterEventArgs(TreeListDataColumn column, CriteriaOperator criteria, GridViewAutoFilterEventKind kind, string value)
			: base(criteria, kind, value) {
			Column = column;
		}
		public TreeListDataColumn Column { get; private set; }
	}
}
