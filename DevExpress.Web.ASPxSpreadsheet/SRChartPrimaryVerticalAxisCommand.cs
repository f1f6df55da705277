/*
 * A drop-down command group for the chart's primary vertical axis, with DefaultDropDownMode set to
 * false.
 */
using DevExpress.XtraSpreadsheet.Commands;
using DevExpress.Web.ASPxSpreadsheet.Internal;

namespace DevExpress.Web.ASPxSpreadsheet {
	public class SRChartPrimaryVerticalAxisCommand : SRDropDownCommandBase {
		protected override SpreadsheetCommandId CommandID { get { return SpreadsheetCommandId.ChartPrimaryVerticalAxisCommandGroup; } }
		protected override bool DefaultDropDownMode { get { return false; } }
		/// <summary>
		/// Adds six sub-commands: hide the axis, the default axis, scaling by thousands, millions
		/// or billions, and a logarithmic scale.
		/// </summary>
		protected override void FillItems() {
			Items.Add(new SRChartHidePrimaryVerticalAxisCommand());
			Items.Add(new SRChartPrimaryVerticalAxisDefaultCommand());
			Items.Add(new SRChartPrimaryVerticalAxisScaleThousandsCommand());
			Items.Add(new SRChartPrimaryVerticalAxisScaleMillionsCommand());
			Items.Add(new SRChartPrimaryVerticalAxisScaleBillionsCommand());
			Items.Add(new SRChartPrimaryVerticalAxisScaleLogarithmCommand());
		}
	}
}
