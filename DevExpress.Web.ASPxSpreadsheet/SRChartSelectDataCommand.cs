/*
 * A ribbon button with access key E, bound to the web chart select-data command; its size, text
 * and images come from SRButtonCommandBase.
 */
using System.Web.UI.WebControls;
using System.Web.UI;
using DevExpress.XtraSpreadsheet.Commands;
using DevExpress.Web.ASPxSpreadsheet.Internal.Commands;
using DevExpress.Web.ASPxSpreadsheet.Internal;

namespace DevExpress.Web.ASPxSpreadsheet {
	public class SRChartSelectDataCommand : SRButtonCommandBase {
		protected override WebSpreadsheetCommandID WebCommandID { get { return WebSpreadsheetCommandID.ChartSelectData; } }
		protected override string DefaultAccessKey { get { return "E"; } }
	}
}
