/*
 * A large ribbon drop-down for the chart axes command group, named by a SpreadsheetCommandId. Its
 * FillItems nests two further drop-down groups, one for each primary axis.
 */
using DevExpress.XtraSpreadsheet.Commands;
using DevExpress.Web.ASPxSpreadsheet.Internal;

namespace DevExpress.Web.ASPxSpreadsheet {
	public class SRChartAxesCommand : SRDropDownCommandBase {
		protected override SpreadsheetCommandId CommandID { get { return SpreadsheetCommandId.ChartAxesCommandGroup; } }
		/// <summary>
		/// Each item added here is itself an SRDropDownCommandBase that fills its own sub-commands.
		/// </summary>
		protected override void FillItems() {
			Items.Add(new SRChartPrimaryHorizontalAxisCommand());
			Items.Add(new SRChartPrimaryVerticalAxisCommand());
		}
		protected override bool DefaultDropDownMode { get { return false; } }
		protected override RibbonItemSize DefaultItemSize { get { return RibbonItemSize.Large; } }
	}
}
