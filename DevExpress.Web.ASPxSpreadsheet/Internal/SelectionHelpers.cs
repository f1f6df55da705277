/*
 * Moves the active worksheet's selection between the server model and the client.
 * LoadClientSelection reads selection keys from request name/value pairs and applies them to the
 * sheet. SerializeSelectionToContext writes those same keys from the model, so its output can be
 * fed back into LoadClientSelection. RenderSelectionToHash instead fills a Hashtable keyed by
 * JSONStates for rendering. SelectionUtils detects whole-row and whole-column selections, and the
 * protection helpers decide which cells and actions a locked sheet still allows.
 */
namespace DevExpress.Web.ASPxSpreadsheet.Internal {
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Collections.Specialized;
	using DevExpress.Web.Internal;
	using DevExpress.XtraSpreadsheet.Localization;
	using DevExpress.XtraSpreadsheet.Model;
	using DevExpress.XtraSpreadsheet.Model.History;
	using DevExpress.XtraSpreadsheet.Commands;
	using Win = DevExpress.XtraSpreadsheet.Model;
	/// <summary>
	/// Wraps a selection and tells whether its active range spans whole rows or whole columns, by
	/// comparing the far edge with the sheet's limits.
	/// </summary>
	public class SelectionUtils {
		Win.SheetViewSelection selection;
		public SelectionUtils(Win.SheetViewSelection selection) {
			this.selection = selection;
		}
		protected Win.SheetViewSelection Selection { get { return selection; } }
		public bool HasEntireRowSelected { 
			get {
				// A whole-row selection must start at column 0 and reach MaxColumnCount - 1. For
				// example, if MaxColumnCount were 100, columns 0..99 qualify while 0..98 do not.
				if(Selection.ActiveRange.TopLeft.Column == 0)
					return Selection.ActiveRange.BottomRight.Column >= Selection.Sheet.MaxColumnCount - 1;
				return false;
			}
		}
		public bool HasEntireColumnSelected {
			get {
				if(Selection.ActiveRange.TopLeft.Row == 0)
					return Selection.ActiveRange.BottomRight.Row >= Selection.Sheet.MaxRowCount - 1;
				return false;
			}
		}
		/// <summary>
		/// These four return -1 when the matching whole-column or whole-row case does not hold;
		/// otherwise they return the active range's edge index.
		/// </summary>
		public int LeftEntireColSelected { get { return HasEntireColumnSelected ? Selection.ActiveRange.TopLeft.Column : -1; } }
		public int RightEntireColSelected { get { return HasEntireColumnSelected ? Selection.ActiveRange.BottomRight.Column : -1; } }
		public int TopEntireRowSelected { get { return HasEntireRowSelected ? Selection.ActiveRange.TopLeft.Row : -1; } }
		public int BottomEntireRowSelected { get { return HasEntireRowSelected ? Selection.ActiveRange.BottomRight.Row : -1; } }
	}
	public static class SelectionHelper {
		/// <summary>
		/// SerializeSelectionToContext writes these key names and LoadClientSelection reads them.
		/// </summary>
		const string QueryStringKey_SelectLeftColIndex = "selectLeftColIndex";
		const string QueryStringKey_SelectTopRowIndex = "selectTopRowIndex";
		const string QueryStringKey_SelectRightColIndex = "selectRightColIndex";
		const string QueryStringKey_SelectBottomRowIndex = "selectBottomRowIndex";
		const string QueryStringKey_ActiveCellColIndex = "activeCellColIndex";
		const string QueryStringKey_ActiveCellRowIndex = "activeCellRowIndex";
		const string QueryStringKey_EntireColsSelected = "entireColsSelected";
		const string QueryStringKey_EntireRowsSelected = "entireRowsSelected";
		const string QueryStringKey_DrawingBoxIndex = "drawingBoxIndex";
		const string QueryStringKey_CommentBoxIndex = "commentBoxIndex";
		const string QueryStringKey_AllSelected = "allSelected";
		const string QueryStringKey_MultiSelection = "multiSelection";
		const string QueryStringKey_Ranges = "ranges";
		static int ParseInt(string str) {
			return SpreadsheetRenderHelper.ParseInt(str);
		}
		/// <summary>
		/// True only when the key has a non-empty value that ParseInt turns into a non-negative
		/// number, so a negative value counts as no range selection.
		/// </summary>
		static bool HasClientSelection(NameValueCollection nameValueCollection, string selectionKeySample) {
			return !string.IsNullOrEmpty(nameValueCollection[selectionKeySample]) 
				&& !(ParseInt(nameValueCollection[selectionKeySample]) < 0);
		}
		public static void LoadClientSelection(Worksheet ActiveSheet, NameValueCollection nameValueCollection) {
			// Captures the modified flag before the selection changes, so it can be restored at
			// the end of the method.
			bool modified = ActiveSheet.Workbook.Modified;
			// Branches are tried in the order range, drawing, comment, select-all. Only the first
			// match is applied, and when none matches the selection is left unchanged.
			if(HasClientSelection(nameValueCollection, QueryStringKey_SelectLeftColIndex)) {
				int selectLeftColIndex = ParseInt(nameValueCollection[QueryStringKey_SelectLeftColIndex]);
				int selectTopRowIndex = ParseInt(nameValueCollection[QueryStringKey_SelectTopRowIndex]);
				int selectRightColIndex = ParseInt(nameValueCollection[QueryStringKey_SelectRightColIndex]);
				int selectBottomRowIndex = ParseInt(nameValueCollection[QueryStringKey_SelectBottomRowIndex]);
				int cellColIndex = ParseInt(nameValueCollection[QueryStringKey_ActiveCellColIndex]);
				int cellRowIndex = ParseInt(nameValueCollection[QueryStringKey_ActiveCellRowIndex]);
				// Only the right and bottom edges are clamped to the last valid index; left, top
				// and the active cell are used as sent.
				selectRightColIndex = Math.Min(selectRightColIndex, ActiveSheet.MaxColumnCount - 1);
				selectBottomRowIndex = Math.Min(selectBottomRowIndex, ActiveSheet.MaxRowCount - 1);
				CellPosition topLeft = new CellPosition(selectLeftColIndex, selectTopRowIndex);
				CellPosition bottomRight = new CellPosition(selectRightColIndex, selectBottomRowIndex);
				CellPosition activeCellPosition = new CellPosition(cellColIndex, cellRowIndex);
				CellRange range = new CellRange(ActiveSheet, topLeft, bottomRight);				
				// Any non-empty value sets these flags, not only "true".
				bool entireColsSelected = !string.IsNullOrEmpty(nameValueCollection[QueryStringKey_EntireColsSelected]);
				bool entireRowsSelected = !string.IsNullOrEmpty(nameValueCollection[QueryStringKey_EntireRowsSelected]);
				bool multiSelection = !string.IsNullOrEmpty(nameValueCollection[QueryStringKey_MultiSelection]);
				if(entireColsSelected) {
					range = CellIntervalRange.CreateColumnInterval(ActiveSheet, selectLeftColIndex, PositionType.Absolute, selectRightColIndex, PositionType.Absolute);
				}
				// This runs after the column case, so when both flags are present the row interval
				// replaces the column interval.
				if(entireRowsSelected) {
					range = CellIntervalRange.CreateRowInterval(ActiveSheet, selectTopRowIndex, PositionType.Absolute, selectBottomRowIndex, PositionType.Absolute);
				}
				// With multiSelection, the ranges JSON is turned into ranges by GetRangesFromLTRB
				// and replaces the single range, and the active cell position is not passed here.
				if(multiSelection) {
					ActiveSheet.Selection.SetSelectedRanges(SpreadsheetRenderHelper.GetRangesFromLTRB(HtmlConvertor.FromJSON<ArrayList>(nameValueCollection[QueryStringKey_Ranges]), ActiveSheet), false);
				}
				else {
					// The last argument is true only for a plain rectangle and false for
					// whole-column or whole-row intervals.
					ActiveSheet.Selection.SetSelection(range, activeCellPosition, !entireColsSelected && !entireRowsSelected);							  
				}
			}
			else if(!string.IsNullOrEmpty(nameValueCollection[QueryStringKey_DrawingBoxIndex])) {
				int drawingIndex = ParseInt(nameValueCollection[QueryStringKey_DrawingBoxIndex]);
				ActiveSheet.Selection.SetSelectedDrawingIndex(drawingIndex);
			}
			else if(!string.IsNullOrEmpty(nameValueCollection[QueryStringKey_CommentBoxIndex])) {
				int commentIndex = ParseInt(nameValueCollection[QueryStringKey_CommentBoxIndex]);
				ActiveSheet.Selection.SelectComment(commentIndex);
			}
			else if(!string.IsNullOrEmpty(nameValueCollection[QueryStringKey_AllSelected])) {
				int activeCellColIndex = ParseInt(nameValueCollection[QueryStringKey_ActiveCellColIndex]);
				int activeCellRowIndex = ParseInt(nameValueCollection[QueryStringKey_ActiveCellRowIndex]);
				CellPosition pos = new CellPosition(activeCellColIndex, activeCellRowIndex);
				ActiveSheet.Selection.SelectAll(pos, true);
			}
			// If the workbook was unmodified before the call, the flag is reset, so a selection
			// change alone does not leave the document marked modified. A workbook that was
			// already modified stays modified.
			if(!modified)
				ActiveSheet.Workbook.Modified = modified;
		}
		/// <summary>
		/// Returns the same Hashtable as RenderSelectionToHash; no JSON text is produced here.
		/// </summary>
		public static Hashtable RenderSelectionToJSON(Worksheet ActiveSheet) {
			return RenderSelectionToHash(ActiveSheet);
		}
		public static Hashtable RenderSelectionToHash(Worksheet ActiveSheet) {
			var hash = new Hashtable();
			RenderSelectionToHash(ActiveSheet, hash);
			return hash;
		}
		/// <summary>
		/// Fills the hash in place, so a caller can pass a table that already holds other state.
		/// </summary>
		public static void RenderSelectionToHash(Worksheet ActiveSheet, Hashtable hash) {
			// For select-all, only the All flag is written before returning; no active cell and no
			// comment or drawing index is added.
			if(ActiveSheet.Selection.IsAllSelected) { 
				hash[JSONStates.All] = 1;
				return;
			}
			var selectionUtils = new SelectionUtils(ActiveSheet.Selection);
			// Whole columns are tested before whole rows, and only the matching pair of edges is
			// written instead of all four range corners.
			if(selectionUtils.HasEntireColumnSelected) {
				hash[JSONStates.EntireColSelected] = 1;
				hash[JSONStates.LeftEntireColSelected] = selectionUtils.LeftEntireColSelected;
				hash[JSONStates.RightEntireColSelected] = selectionUtils.RightEntireColSelected;
			}
			else if(selectionUtils.HasEntireRowSelected) {
				hash[JSONStates.EntireRowSelected] = 1;
				hash[JSONStates.TopEntireRowSelected] = selectionUtils.TopEntireRowSelected;
				hash[JSONStates.BottomEntireRowSelected] = selectionUtils.BottomEntireRowSelected;
			}
			else {
				hash[JSONStates.SelectLeftColIndex] = ActiveSheet.Selection.ActiveRange.TopLeft.Column;
				hash[JSONStates.SelectTopRowIndex] = ActiveSheet.Selection.ActiveRange.TopLeft.Row;
				hash[JSONStates.SelectRightColIndex] = ActiveSheet.Selection.ActiveRange.BottomRight.Column;
				hash[JSONStates.SelectBottomRowIndex] = ActiveSheet.Selection.ActiveRange.BottomRight.Row;
			}
			// The active cell is written in every case except select-all.
			hash[JSONStates.ActiveCellColIndex] = ActiveSheet.Selection.ActiveCell.Column;
			hash[JSONStates.ActiveCellRowIndex] = ActiveSheet.Selection.ActiveCell.Row;
			// A selected comment takes precedence over a drawing, and for drawings only the first
			// selected index is sent.
			if(ActiveSheet.Selection.IsCommentSelected) {
				hash[JSONStates.SelectedCommentIndex] = 1;
				hash[JSONStates.CommentBoxIndex] = ActiveSheet.Selection.SelectedCommentIndex;
			}
			else if(ActiveSheet.Selection.IsDrawingSelected) {
				hash[JSONStates.SelectedDrawingIndex] = 1;
				hash[JSONStates.DrawingBoxIndex] = ActiveSheet.Selection.SelectedDrawingIndexes[0];
			}
		}
		/// <summary>
		/// Builds the key/value form that LoadClientSelection reads. Select-all writes its flag
		/// plus the active cell. A drawing or chart writes only its first index, or nothing when
		/// the list is null or empty. Any other selection writes the active cell, the range edges
		/// and the whole-column, whole-row and multi-selection flags.
		/// </summary>
		public static NameValueCollection SerializeSelectionToContext(Worksheet ActiveSheet) {
			var selection = ActiveSheet.Selection;
			var nameValueCollection = new NameValueCollection();
			if(selection.IsAllSelected) {
				nameValueCollection.Add(QueryStringKey_AllSelected, "true");
				nameValueCollection.Add(QueryStringKey_ActiveCellColIndex, selection.ActiveCell.Column.ToString());
				nameValueCollection.Add(QueryStringKey_ActiveCellRowIndex, selection.ActiveCell.Row.ToString());
			}
			else if(selection.IsDrawingSelected || selection.IsChartSelected) {
				var drawingIndexes = selection.SelectedDrawingIndexes;
				if(drawingIndexes != null && drawingIndexes.Count > 0)
					nameValueCollection.Add(QueryStringKey_DrawingBoxIndex, drawingIndexes[0].ToString());
			}
			else {
				nameValueCollection.Add(QueryStringKey_ActiveCellColIndex, selection.ActiveCell.Column.ToString());
				nameValueCollection.Add(QueryStringKey_ActiveCellRowIndex, selection.ActiveCell.Row.ToString());
				nameValueCollection.Add(QueryStringKey_SelectBottomRowIndex, selection.ActiveRange.BottomRowIndex.ToString());
				nameValueCollection.Add(QueryStringKey_SelectLeftColIndex, selection.ActiveRange.LeftColumnIndex.ToString());
				nameValueCollection.Add(QueryStringKey_SelectRightColIndex, selection.ActiveRange.RightColumnIndex.ToString());
				nameValueCollection.Add(QueryStringKey_SelectTopRowIndex, selection.ActiveRange.TopRowIndex.ToString());
				var selectionUtils = new SelectionUtils(selection);
				if(selectionUtils.HasEntireColumnSelected)
					nameValueCollection.Add(QueryStringKey_EntireColsSelected, "true");
				// Both flags can be written together; LoadClientSelection then builds the row
				// interval.
				if(selectionUtils.HasEntireRowSelected)
					nameValueCollection.Add(QueryStringKey_EntireRowsSelected, "true");
				if(selection.IsMultiSelection) {
					nameValueCollection.Add(QueryStringKey_MultiSelection, "true");
					// Only SelectedRanges[0] is converted to the left/top/right/bottom list stored
					// under the ranges key.
					nameValueCollection.Add(QueryStringKey_Ranges, HtmlConvertor.ToJSON(ValidationHelper.GetLTRBListFromCellRange(selection.SelectedRanges[0])));
				}
			}
			return nameValueCollection;
		}
	}
	/// <summary>
	/// Reports workbook and sheet protection, and lists which cells of a page a locked sheet still
	/// lets the user edit.
	/// </summary>
	public static class TileCellProtectionHelper {
		public static bool IsWorkbookLocked(DocumentModel Workbook) {
			return Workbook.Properties.Protection.IsLocked;
		}
		public static bool IsSheetLocked(DevExpress.XtraSpreadsheet.Layout.Page page) {
			return IsSheetLocked(page.DocumentLayout.DocumentModel.ActiveSheet);
		}
		public static bool IsSheetLocked(Worksheet sheet) {
			return sheet.Properties.Protection.SheetLocked;
		}
		/// <summary>
		/// Returns null when the sheet is not locked or when no cell in the page's grid is
		/// editable; otherwise it returns a list of CellPositionJSON. Columns form the outer loop,
		/// from the page's first to last model index, and rows the inner loop. For example, columns
		/// 2..3 and rows 5..6 are checked as (2,5), (2,6), (3,5), (3,6).
		/// </summary>
		public static object GetUnlockedCellPositionList(DevExpress.XtraSpreadsheet.Layout.Page page, DevExpress.XtraSpreadsheet.Layout.TilePosition tilePosition) {			
			if (!IsSheetLocked(page))
				return null;
			List<JSONTypes.CellPositionJSON> cellPositions = new List<JSONTypes.CellPositionJSON>();
			int startColModelIndex = page.GridColumns.ActualFirst.ModelIndex;
			int endColModelIndex = page.GridColumns.ActualLast.ModelIndex;
			int startRowModelIndex = page.GridRows.ActualFirst.ModelIndex;
			int endRowModelIndex = page.GridRows.ActualLast.ModelIndex;
			for (int i = startColModelIndex; i <= endColModelIndex; i++) {
				for(int j = startRowModelIndex; j <= endRowModelIndex; j++) {
					if(ProtectionResolver.CanEditActiveSheetCellContent(page, i, j)) {
						cellPositions.Add(new JSONTypes.CellPositionJSON(i, j));
					}
				}
			}
			if (cellPositions.Count == 0)
				return null;
			return cellPositions;
		}
	}
	/// <summary>
	/// Answers protection questions for a worksheet. The object and pivot checks allow the action
	/// whenever the sheet is not locked.
	/// </summary>
	public static class ProtectionResolver {
		/// <summary>
		/// Every cell check passes this value to Worksheet.CanEditCellContent. It is a mutable
		/// static, so setting it affects all callers.
		/// </summary>
		public static bool IsCheckAccessRightsSupported = false;
		public static bool SheetLocked(Worksheet worksheet) {
			return worksheet.Properties.Protection.SheetLocked;
		}
		public static bool CanEditCellContent(Worksheet worksheet, CellPosition CellPosition) {
			// Only a null result counts as editable; any returned object means the cell cannot be
			// edited.
			var canEditCellContent = worksheet.CanEditCellContent(CellPosition, IsCheckAccessRightsSupported);
			return canEditCellContent == null;
		}
		public static bool CanEditActiveSheetCellContent(DevExpress.XtraSpreadsheet.Layout.Page page, int colIndex, int rowIndex) {
			return CanEditCellContent(page.DocumentLayout.DocumentModel.ActiveSheet, new CellPosition(colIndex, rowIndex));
		}
		public static bool IsResizingAvailable(Worksheet worksheet, bool isColumn) {
			if(SheetLocked(worksheet)) {
				// On a locked sheet, the lock for the given axis decides: columns use
				// FormatColumnsLocked and rows use FormatRowsLocked. An unlocked sheet always
				// allows resizing.
				bool formatingAvailable = isColumn ? worksheet.Properties.Protection.FormatColumnsLocked : worksheet.Properties.Protection.FormatRowsLocked;
				return !formatingAvailable;
			}
			return true;
		}
		public static bool CanEditObjects(Worksheet worksheet) {
			// Allowed when the sheet is unlocked, or when the sheet is locked but its objects lock
			// is off; the pivot check below follows the same pattern.
			return !worksheet.Properties.Protection.SheetLocked || !worksheet.Properties.Protection.ObjectsLocked;
		}
		public static bool CanUsePivotTableAndPivotChart(Worksheet worksheet) {
			return !worksheet.Properties.Protection.SheetLocked || !worksheet.Properties.Protection.PivotTablesLocked;
		}
	}
}
