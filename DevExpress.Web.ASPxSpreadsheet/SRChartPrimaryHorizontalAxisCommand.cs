/*
 * A drop-down command group for the chart's primary horizontal axis, with DefaultDropDownMode set
 * to false. FillItems adds four sub-commands: hide the axis, left-to-right, hide labels and
 * right-to-left.
 */
using DevExpress.XtraSpreadsheet.Commands;
using DevExpress.Web.ASPxSpreadsheet.Internal;

namespace DevExpress.Web.ASPxSpreadsheet {
	public class SRChartPrimaryHorizontalAxisCommand : SRDropDownCommandBase {
		protected override SpreadsheetCommandId CommandID { get { return SpreadsheetCommandId.ChartPrimaryHorizontalAxisCommandGroup; } }
		protected override bool DefaultDropDownMode { get { return false; } }
		protected override void FillItems() {
			Items.Add(new SRChartHidePrimaryHorizontalAxisCommand());
			Items.Add(new SRChartPrimaryHorizontalAxisLeftToRightCommand());
			Items.Add(new SRChartPrimaryHorizontalAxisHideLabelsCommand());
			Items.Add(new SRChartPrimaryHorizontalAxisRightToLeftCommand());
		}
	}
}
