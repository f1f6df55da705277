/*
 * Carries the data of a tree-list batch update, exposing inserted records as node objects that can
 * nest child nodes and hold a parent key. The inherited insert list is still reachable but hidden
 * from designers and editor browsing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.UI.WebControls;
using DevExpress.Web.Data;
namespace DevExpress.Web.ASPxTreeList {
	using System.ComponentModel;
	public class ASPxTreeListBatchUpdateEventArgs : ASPxDataBatchUpdateEventArgs {
		public ASPxTreeListBatchUpdateEventArgs() {
			InsertNodes = new List<ASPxTreeListInsertNodeInfo>();
		}
		public List<ASPxTreeListInsertNodeInfo> InsertNodes { get; private set; }
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public new List<ASPxDataInsertValues> InsertValues {
			get { return base.InsertValues; }
		}
	}
	public class ASPxTreeListInsertNodeInfo : ASPxDataInsertValues {
		public ASPxTreeListInsertNodeInfo() {
			ChildNodes = new List<ASPxTreeListInsertNodeInfo>();
		}
		/// <summary>
		/// Takes the record key and new values from a plain insert entry; if those values hold the
		/// "DX_ParentRecordKey_DX" entry, its string form becomes ParentNodeKey, otherwise
		/// ParentNodeKey stays null.
		/// </summary>
		internal ASPxTreeListInsertNodeInfo(ASPxDataInsertValues values) : base(values.RecordKey) {
			ChildNodes = new List<ASPxTreeListInsertNodeInfo>();
			NewValues = values.NewValues;
			if(NewValues.Contains("DX_ParentRecordKey_DX"))
				this.ParentNodeKey = NewValues["DX_ParentRecordKey_DX"].ToString();
		}
		[Description("Specifies the parent node’s key value.")]
		public string ParentNodeKey { get; set; }
		[Description("Gets the currently inserted node’s child nodes.")]
		public List<ASPxTreeListInsertNodeInfo> ChildNodes { get; private set; }
	}
}
