/*
 * A ribbon button with access key W that switches a chart's rows and columns. It is named by a
 * SpreadsheetCommandId, where the other buttons here use a WebSpreadsheetCommandID.
 */
using System.Web.UI.WebControls;
using System.Web.UI;
using DevExpress.Web.ASPxSpreadsheet.Internal.Commands;
using DevExpress.Web.ASPxSpreadsheet.Internal;
using DevExpress.XtraSpreadsheet.Commands;

namespace DevExpress.Web.ASPxSpreadsheet {
	public class SRChartSwitchRowColumnCommand : SRButtonCommandBase {
		protected override SpreadsheetCommandId CommandID { get { return SpreadsheetCommandId.ChartSwitchRowColumn; } }
		protected override string DefaultAccessKey { get { return "W"; } }
	}
}
