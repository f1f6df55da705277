/*
 * Converts a WebChartControl layout between XML and JSON. GenerateChartLayoutJson saves the
 * chart's XML to a memory stream and converts it to JSON. CreateChartFromJson turns JSON back into
 * XML bytes and loads them into a new control's chart.
 */
using System.IO;
using DevExpress.XtraCharts.Native;
using DevExpress.XtraPrinting.Native.WebClientUIControl;

namespace DevExpress.XtraCharts.Web.Designer.Native {
	public static class ChartLayoutJsonSerializer {
		public static string GenerateChartLayoutJson(WebChartControl chart) {
			MemoryStream xmlLayoutStream = new MemoryStream();
			chart.SaveToStream(xmlLayoutStream);
			return JsonConverter.XmlToJson(xmlLayoutStream, true);
		}
		public static WebChartControl CreateChartFromJson(string json) {
			var xml2 = JsonConverter.JsonToXml(json, true);
			using(MemoryStream ms = new MemoryStream(xml2)) {
				var ch = new WebChartControl();
				((IChartContainer)ch).Chart.LoadLayout(ms);
				return ch;
			}
		}
	}
}
