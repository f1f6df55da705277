/*
 * Converts a table's six borders (outer top, left, right and bottom plus inside horizontal and
 * vertical) between the document model and a nested hashtable keyed by JSON property ids. Each
 * border is passed to BorderBaseExporter. Export builds a fresh table with one nested entry per
 * border. Import fills the border objects already held by an existing TableBorders and does not
 * create new ones.
 */
#region Using Directives

using System.Collections;
using DevExpress.XtraRichEdit.Model;

#endregion

namespace DevExpress.Web.ASPxRichEdit.Export {
	public static class TableBordersExporter {
		#region Export|Import
		/// <summary>
		/// Each of the six borders is serialized separately, with the colour cache passed through,
		/// and stored as its own nested hashtable under its JSON key, so the result has six
		/// entries.
		/// </summary>
		public static Hashtable ToHashtable(TableBorders from, ColorModelInfoCache colorModelInfoCache) {
			Hashtable htJSON = new Hashtable();
			ExportHelper.HtAdd(htJSON, JSONTableBordersProperty.TopBorder, BorderBaseExporter.ToHashtable(from.TopBorder, colorModelInfoCache));
			ExportHelper.HtAdd(htJSON, JSONTableBordersProperty.LeftBorder, BorderBaseExporter.ToHashtable(from.LeftBorder, colorModelInfoCache));
			ExportHelper.HtAdd(htJSON, JSONTableBordersProperty.RightBorder, BorderBaseExporter.ToHashtable(from.RightBorder, colorModelInfoCache));
			ExportHelper.HtAdd(htJSON, JSONTableBordersProperty.BottomBorder, BorderBaseExporter.ToHashtable(from.BottomBorder, colorModelInfoCache));
			ExportHelper.HtAdd(htJSON, JSONTableBordersProperty.InsideHorizontalBorder, BorderBaseExporter.ToHashtable(from.InsideHorizontalBorder, colorModelInfoCache));
			ExportHelper.HtAdd(htJSON, JSONTableBordersProperty.InsideVerticalBorder, BorderBaseExporter.ToHashtable(from.InsideVerticalBorder, colorModelInfoCache));
			return htJSON;
		}
		/// <summary>
		/// Each nested hashtable is looked up by the same key ToHashtable wrote and applied to the
		/// matching border already owned by to, so a round trip puts each side back where it came
		/// from.
		/// </summary>
		public static void FromHashtable(Hashtable from, TableBorders to, WebCaches webCaches) {
			BorderBaseExporter.FromHashtable(JSONImportHelper.HtValue<Hashtable>(from, JSONTableBordersProperty.TopBorder), to.TopBorder, webCaches);
			BorderBaseExporter.FromHashtable(JSONImportHelper.HtValue<Hashtable>(from, JSONTableBordersProperty.LeftBorder), to.LeftBorder, webCaches);
			BorderBaseExporter.FromHashtable(JSONImportHelper.HtValue<Hashtable>(from, JSONTableBordersProperty.RightBorder), to.RightBorder, webCaches);
			BorderBaseExporter.FromHashtable(JSONImportHelper.HtValue<Hashtable>(from, JSONTableBordersProperty.BottomBorder), to.BottomBorder, webCaches);
			BorderBaseExporter.FromHashtable(JSONImportHelper.HtValue<Hashtable>(from, JSONTableBordersProperty.InsideHorizontalBorder), to.InsideHorizontalBorder, webCaches);
			BorderBaseExporter.FromHashtable(JSONImportHelper.HtValue<Hashtable>(from, JSONTableBordersProperty.InsideVerticalBorder), to.InsideVerticalBorder, webCaches);
		}
		#endregion
	}
}
