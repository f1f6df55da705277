/*
 * Adapts the shared grid auto-filter logic to the tree list. The base class drives filter-row
 * editors, criteria and events, while each override here either builds the tree-list-specific
 * event argument type or forwards to the tree list or its render helper. The Raise methods cast
 * their arguments back to tree list types and depend on the matching Create overrides having
 * produced them. ConvertValue turns filter input into the field's type using a property descriptor
 * found by field name. The search panel column list gains a preview entry when preview search is
 * enabled.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Web.Hosting;
using System.ComponentModel;
using DevExpress.Data;
using DevExpress.Data.Filtering;
using DevExpress.Web.Internal;
using DevExpress.Web.ASPxTreeList.Internal;
namespace DevExpress.Web.ASPxTreeList {
	public class TreeListFilterHelper : GridAutoFilterHelper {
		public const string PreviewUnboundColumnName = "_DXUnboundPreviewColumn_";
		public TreeListFilterHelper(ASPxTreeList owner)
			: base(owner) {
		}
		public ASPxTreeList TreeList { get { return (ASPxTreeList)Owner; } }
		public TreeListRenderHelper RenderHelper { get { return TreeList.RenderHelper; } }
		protected override bool ShowFilterRowMenu { get { return TreeList.Settings.ShowFilterRowMenu; } }
		protected override bool AllowMultiColumnAutoFilter { get { return RenderHelper.AllowMultiColumnAutoFilter; } }
		public Dictionary<string, CriteriaOperator> CreateMultiColumnAutoFilter(Dictionary<TreeListDataColumn, string> values) {
			// Re-keys the dictionary by the base column interface so the shared overload can build
			// the per-column criteria.
			return CreateMultiColumnAutoFilter(values.ToDictionary(item => (IWebGridDataColumnBase)item.Key, item => item.Value));
		}
		protected override ASPxGridEditorCreateEventArgs CreateEditorCreateArgs(IWebGridDataColumnBase column, EditPropertiesBase prop, object value) {
			return new ASPxTreeListEditorCreateEventArgs(column as TreeListDataColumn, prop, value);
		}
		protected override ASPxGridEditorEventArgs CreateEditorEventArgs(IWebGridDataColumnBase column, ASPxEditBase editor, object value) {
			return new ASPxTreeListEditorEventArgs(column as TreeListDataColumn, editor, null, value);
		}
		protected override GridAutoFilterEventArgs CreateCriteriaArgs(IWebGridDataColumnBase column, CriteriaOperator criteria, string value, GridViewAutoFilterEventKind kind) {
			// Uses a direct cast, so a column that is not a TreeListDataColumn throws
			// InvalidCastException here, unlike the "as" casts in the two methods above, which
			// yield null.
			return new ASPxTreeListAutoFilterEventArgs((TreeListDataColumn)column, criteria, kind, value);
		}
		protected override GridOnClickRowFilterEventArgs CreateOnClickRowFilterArgs(GridViewAutoFilterEventKind editKind) {
			return new ASPxTreeListOnClickRowFilterEventArgs(editKind);
		}
		protected override CreateEditControlArgs CreateCreateEditControlArgs(object value, Type dataType, EditorInplaceMode mode) {
			return new CreateEditControlArgs(value, dataType, TreeList.ImagesEditors, 
				TreeList.StylesEditors, TreeList, mode, RenderHelper.InplaceAllowEditorSizeRecalc);
		}
		/// <summary>
		/// The Raise overrides cast their arguments to tree list types. Arguments not created by
		/// the Create overrides above would throw InvalidCastException.
		/// </summary>
		protected override void RaiseAutoFilterEditorCreate(ASPxGridEditorCreateEventArgs args) {
			TreeList.RaiseAutoFilterEditorCreate((ASPxTreeListEditorCreateEventArgs)args);
		}
		protected override void RaiseAutoFilterEditorInitialize(ASPxGridEditorEventArgs args) {
			TreeList.RaiseAutoFilterEditorInitialize((ASPxTreeListEditorEventArgs)args);
		}
		protected override void RaiseProcessColumnAutoFilter(GridAutoFilterEventArgs e) {
			TreeList.RaiseProcessColumnAutoFilter((ASPxTreeListAutoFilterEventArgs)e);
		}
		protected override void RaiseProcessOnClickRowFilter(GridOnClickRowFilterEventArgs args) {
			TreeList.RaiseProcessOnClickRowFilter((ASPxTreeListOnClickRowFilterEventArgs)args);
		}
		protected override EditPropertiesBase CreatePropertiesByDataType(Type type) {
			return RenderHelper.CreatePropertiesByDataType(type);
		}
		protected override IWebGridDataColumnBase FindDataColumn(string fieldName) {
			return TreeList.FindDataColumn(fieldName);
		}
		protected override string GetFilterOnChangedFunction() {
			return RenderHelper.GetFilterOnChangedFunction();
		}
		protected override string GetFilterOnKeyPressFunction() {
			return RenderHelper.GetFilterOnKeyPressFunction();
		}
		protected override string GetFilterOnSpecKeyPressFunction() {
			return RenderHelper.GetFilterOnSpecKeyPressFunction();
		}
		protected override string GetFilterOnUserInputFunction() {
			return RenderHelper.GetFilterOnUserInputFunction();
		}
		protected override string GetHeaderCaption(IWebGridDataColumnBase column) {
			return column.ToString();
		}
		/// <summary>
		/// Null is returned unchanged. A string bound for a floating-point field is first
		/// normalized with the invariant culture. If no property descriptor exists for the field,
		/// the result is null and the input is dropped; for example, an unknown field with "abc"
		/// gives null. If conversion throws, the possibly normalized value is returned unconverted.
		/// </summary>
		protected internal override object ConvertValue(string fieldName, object value) {
			if(value == null)
				return value;
			if(value is string && DataUtils.IsFloatType(TreeList.TreeDataHelper.GetFieldType(fieldName))) { 
				value = DataUtils.FixFloatingPoint(value.ToString(), CultureInfo.InvariantCulture); 
			}
			DataColumnInfo column = CreateDataColumnInfo(fieldName);
			if(column == null)
				return null;
			try {
				return column.ConvertValue(value);
			}
			catch {
				return value;
			}
		}
		protected virtual object ConvertColumnValue(DataColumnInfo column, object value) {
			return column.ConvertValue(value);
		}
		/// <summary>
		/// Returns null when the tree's data helper finds no property descriptor for fieldName, and
		/// ConvertValue turns that into a null result.
		/// </summary>
		protected internal DataColumnInfo CreateDataColumnInfo(string fieldName) {
			PropertyDescriptor property = TreeList.TreeDataHelper.FindPropertyDescriptor(fieldName);
			if(property != null) {
				return new DataColumnInfo(property, true);
			}
			return null;
		}
		protected override ICollection CreateSearchPanelColumnInfoList() {
			// OfType drops any base entries that are not SearchPanelColumnInfoWrapperBase before
			// the list is extended.
			List<SearchPanelColumnInfoWrapperBase> result = base.CreateSearchPanelColumnInfoList().OfType<SearchPanelColumnInfoWrapperBase>().ToList();
			if(RenderHelper.IsPreviewSearchEnabled) {
				// The preview wrapper is appended last, only when preview search is enabled.
				result.Add(new SearchPanelPreviewColumnInfoWrapper(TreeList));
			}
			return result;
		}
	}
}
