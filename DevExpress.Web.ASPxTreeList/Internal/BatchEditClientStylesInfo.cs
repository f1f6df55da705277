/*
 * Supplies the tree list's batch-edit client style information by overriding the style getters of
 * GridClientStylesInfoBase, each delegating to the tree list's render helper. PopulateStyleInfo
 * first lets the base fill the style dictionary, then adds one entry per row indent type.
 * Column-specific modified-cell styles are keyed by each column's global index.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.UI.WebControls;

namespace DevExpress.Web.ASPxTreeList.Internal {
	using DevExpress.Web.Internal;
	using DevExpress.Web.ASPxTreeList.Internal;

	public class BatchEditClientStylesInfo: GridClientStylesInfoBase {
		internal const string IndentCellItemKey = "tlic_";
		public BatchEditClientStylesInfo(ASPxTreeList treeList)
			: base(treeList) {
		}
		/// <summary>
		/// The constructor only accepts an ASPxTreeList, so this cast of Owner holds for every
		/// instance.
		/// </summary>
		protected ASPxTreeList TreeList { get { return (ASPxTreeList)Owner; } }
		protected new TreeListRenderHelper RenderHelper { get { return TreeList.RenderHelper; } }
		protected override WebControl CreateErrorItemControl() {
			return new TreeListErrorRow(RenderHelper, -2147483547);
		}
		protected override AppearanceStyleBase GetFocusedCellStyle() {
			return RenderHelper.GetFocusedCellStyle();
		}
		protected override AppearanceStyleBase GetBatchEditCellStyle() {
			return RenderHelper.GetBatchEditCellStyle();
		}
		protected override AppearanceStyleBase GetBatchEditModifiedCellStyle() {
			return RenderHelper.GetBatchEditModifiedCellStyle();
		}
		protected override AppearanceStyleBase GetBatchEditMergedModifiedCellStyle() {
			return RenderHelper.GetBatchEditMergedModifiedCellStyle();
		}
		protected override AppearanceStyleBase GetBatchEditDeletedItemStyle() {
			return RenderHelper.GetBatchEditDeletedItemStyle();
		}
		protected override void AppendOwnerControlCssClassName(WebControl control) {
			RenderHelper.AppendGridCssClassName(control);
		}
		protected override Dictionary<int, AppearanceStyleBase> GetColumnBatchEditModifiedCellStyles() {
			// Only edit columns whose modified-cell style is non-empty get an entry, keyed by
			// global column index rather than by position among edit columns.
			var columns = RenderHelper.EditColumns.Where(c => !c.BatchEditModifiedCellStyle.IsEmpty);
			var source = columns.ToDictionary<TreeListDataColumn, int, AppearanceStyleBase>(
				c => TreeList.GetColumnGlobalIndex(c), c => c.BatchEditModifiedCellStyle);
			return source;
		}
		protected override AppearanceStyleBase MergeStyles(AppearanceStyleBase style1, AppearanceStyleBase style2) {
			return RenderHelper.MergeStyle<AppearanceStyle>(new[] { style1, style2 });
		}
		protected override void PopulateStyleInfo(Dictionary<string, object> styleInfo) {
			base.PopulateStyleInfo(styleInfo);
			// Concatenating the boxed enum value uses its member name, so a member named X yields
			// the key "tlic_X".
			foreach (var indentType in Enum.GetValues(typeof(TreeListRowIndentType))) {
				styleInfo[IndentCellItemKey + indentType] = GetStyleInfo(GetIndentStyle((TreeListRowIndentType)indentType));
			}
		}
		protected AppearanceStyleBase GetIndentStyle(TreeListRowIndentType indentType) {
			// The indent system class is set first and the tree-line cell style for the indent
			// type is then copied onto this new style object.
			AppearanceStyle style = new AppearanceStyle() { CssClass = RenderHelper.IndentCellSystemClassName };
			style.CopyFrom(RenderHelper.GetTreeLineCellStyle(indentType, false));
			return style;
		}

	}
}
