/*
 * Does the same two-way conversion for the borders of a single table cell, which has top-left and
 * top-right diagonal borders in place of a table's inside borders. Each border is handled by
 * BorderBaseExporter under its JSON key. It also supplies value equality and a hash code built
 * from the same six per-border comparisons, so two border sets can be compared by content rather
 * than by reference.
 */
#region Using Directives

using System.Collections;
using DevExpress.XtraRichEdit.Model;

#endregion

namespace DevExpress.Web.ASPxRichEdit.Export {
	public static class TableCellBordersExporter {
		#region Export|Import
		/// <summary>
		/// Produces a hashtable with six entries, one nested border table per side or diagonal,
		/// keyed by the cell-border JSON property ids.
		/// </summary>
		public static Hashtable ToHashtable(TableCellBorders from, ColorModelInfoCache colorModelInfoCache) {
			Hashtable htJSON = new Hashtable();
			ExportHelper.HtAdd(htJSON, JSONTableCellBordersProperty.TopBorder, BorderBaseExporter.ToHashtable(from.TopBorder, colorModelInfoCache));
			ExportHelper.HtAdd(htJSON, JSONTableCellBordersProperty.LeftBorder, BorderBaseExporter.ToHashtable(from.LeftBorder, colorModelInfoCache));
			ExportHelper.HtAdd(htJSON, JSONTableCellBordersProperty.RightBorder, BorderBaseExporter.ToHashtable(from.RightBorder, colorModelInfoCache));
			ExportHelper.HtAdd(htJSON, JSONTableCellBordersProperty.BottomBorder, BorderBaseExporter.ToHashtable(from.BottomBorder, colorModelInfoCache));
			ExportHelper.HtAdd(htJSON, JSONTableCellBordersProperty.TopLeftDiagonalBorder, BorderBaseExporter.ToHashtable(from.TopLeftDiagonalBorder, colorModelInfoCache));
			ExportHelper.HtAdd(htJSON, JSONTableCellBordersProperty.TopRightDiagonalBorder, BorderBaseExporter.ToHashtable(from.TopRightDiagonalBorder, colorModelInfoCache));
			return htJSON;
		}
		/// <summary>
		/// Reads each nested border table by its key and writes it into the existing border object
		/// of to. The key order matches ToHashtable, so each border returns to the same side.
		/// </summary>
		public static void FromHashtable(Hashtable from, TableCellBorders to, WebCaches webCaches) {
			BorderBaseExporter.FromHashtable(JSONImportHelper.HtValue<Hashtable>(from, JSONTableCellBordersProperty.TopBorder), to.TopBorder, webCaches);
			BorderBaseExporter.FromHashtable(JSONImportHelper.HtValue<Hashtable>(from, JSONTableCellBordersProperty.LeftBorder), to.LeftBorder, webCaches);
			BorderBaseExporter.FromHashtable(JSONImportHelper.HtValue<Hashtable>(from, JSONTableCellBordersProperty.RightBorder), to.RightBorder, webCaches);
			BorderBaseExporter.FromHashtable(JSONImportHelper.HtValue<Hashtable>(from, JSONTableCellBordersProperty.BottomBorder), to.BottomBorder, webCaches);
			BorderBaseExporter.FromHashtable(JSONImportHelper.HtValue<Hashtable>(from, JSONTableCellBordersProperty.TopLeftDiagonalBorder), to.TopLeftDiagonalBorder, webCaches);
			BorderBaseExporter.FromHashtable(JSONImportHelper.HtValue<Hashtable>(from, JSONTableCellBordersProperty.TopRightDiagonalBorder), to.TopRightDiagonalBorder, webCaches);
		}
		#endregion
		/// <summary>
		/// Two border sets are equal only when all six borders match pairwise under
		/// BorderBaseExporter.Equals. The &amp;&amp; chain stops at the first mismatch.
		/// </summary>
		internal static bool Equals(TableCellBorders borders1, TableCellBorders borders2) {
			return
				BorderBaseExporter.Equals(borders1.BottomBorder, borders2.BottomBorder) &&
				BorderBaseExporter.Equals(borders1.LeftBorder, borders2.LeftBorder) &&
				BorderBaseExporter.Equals(borders1.RightBorder, borders2.RightBorder) &&
				BorderBaseExporter.Equals(borders1.TopBorder, borders2.TopBorder) &&
				BorderBaseExporter.Equals(borders1.TopLeftDiagonalBorder, borders2.TopLeftDiagonalBorder) &&
				BorderBaseExporter.Equals(borders1.TopRightDiagonalBorder, borders2.TopRightDiagonalBorder);
		}
		/// <summary>
		/// Combines the six per-border hashes with XOR. Every border compared in Equals feeds the
		/// hash, so equal border sets always hash equally. A border added to one method must also
		/// be added to the other.
		/// </summary>
		internal static int GetHashCode(TableCellBorders borders) {
			return
				BorderBaseExporter.GetHashCode(borders.BottomBorder) ^
				BorderBaseExporter.GetHashCode(borders.LeftBorder) ^
				BorderBaseExporter.GetHashCode(borders.RightBorder) ^
				BorderBaseExporter.GetHashCode(borders.TopBorder) ^
				BorderBaseExporter.GetHashCode(borders.TopLeftDiagonalBorder) ^
				BorderBaseExporter.GetHashCode(borders.TopRightDiagonalBorder);
		}
	}
}
