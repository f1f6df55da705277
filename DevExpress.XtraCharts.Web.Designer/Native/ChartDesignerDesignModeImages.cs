/*
 * Supplies the chart designer's design-time icon by giving the base class an icon name, the type
 * whose assembly holds the image, and the resource path prefix.
 */
using System;
using DevExpress.Web.WebClientUIControl.Internal;

namespace DevExpress.XtraCharts.Web.Designer.Native {
	class ChartDesignerDesignModeImages : ClientControlsDesignModeImages {
		protected override string IconName {
			get { return "ASPxChartDesignerDesignTimeIcon"; }
		}
		protected override Type GetResourceType() {
			return typeof(ASPxChartDesigner);
		}
		protected override string GetResourceImagePath() {
			return "DevExpress.XtraCharts.Web.Images.";
		}
	}
}
