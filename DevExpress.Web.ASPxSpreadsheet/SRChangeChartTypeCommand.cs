/*
 * A large ribbon button with access key C, bound to the chart-type command through a
 * WebSpreadsheetCommandID; its text and images come from SRButtonCommandBase.
 */
using DevExpress.XtraSpreadsheet.Commands;
using DevExpress.Web.ASPxSpreadsheet.Internal.Commands;
using DevExpress.Web.ASPxSpreadsheet.Internal;

namespace DevExpress.Web.ASPxSpreadsheet {
	public class SRChangeChartTypeCommand : SRButtonCommandBase {
		protected override string DefaultAccessKey { get { return "C"; } }
		protected override WebSpreadsheetCommandID WebCommandID { get { return WebSpreadsheetCommandID.ChartChangeType; } }
		protected override RibbonItemSize DefaultItemSize { get { return RibbonItemSize.Large; } }
	}
}
