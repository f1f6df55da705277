/*
 * Builds the design-mode info for the chart designer by reading an embedded HTML resource from the
 * designer's assembly. It pairs that text with the designer image set under the title "Chart
 * Designer".
 */
using System.IO;
using DevExpress.Web.WebClientUIControl.Internal;
using System.Reflection;

namespace DevExpress.XtraCharts.Web.Designer.Native {
	public static class ChartDesignerDesignModeInfoGenerator {
		static string LoadDescription() {
			Assembly assembly = typeof(ASPxChartDesigner).Assembly;
			// GetManifestResourceStream returns null for an unknown name, so this string must
			// match the embedded resource name exactly.
			Stream stream = assembly.GetManifestResourceStream(@"DevExpress.XtraCharts.Web.Content.ASPxChartDesignerDesignTimeView.html");
			using(StreamReader reader = new StreamReader(stream)) {
				return reader.ReadToEnd();
			}
		}
		public static ClientControlsDesignModeInfo Generate() {
			string description = LoadDescription();
			return new ClientControlsDesignModeControlInfo<ChartDesignerDesignModeImages>("Chart Designer", description);
		}
	}
}
