/*
 * Data contract for a field-list request, mapping the JSON keys path, dataSource and id;
 * ChartHandler reads Id and DataMember.
 */
using System.Runtime.Serialization;

namespace DevExpress.XtraCharts.Web.Designer.Native {
	[DataContract]
	public class FieldListRequest {
		[DataMember(Name = "path")]
		public string DataMember { get; set; }
		[DataMember(Name = "dataSource")]
		public string DataSourceJson { get; set; }
		[DataMember(Name = "id")]
		public string Id { get; set; }
	}
}
