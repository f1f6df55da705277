/*
 * JSON envelope for handler replies, with a success flag, an error text and a typed result under
 * the keys success, error and result.
 */
using System.Runtime.Serialization;

namespace DevExpress.XtraCharts.Web.Designer.Native {

	[DataContract]
	public class JsonResultWrapper<T> {
		[DataMember(Name = "success")]
		public bool Success { get; set; }
		[DataMember(Name = "error")]
		public string Error { get; set; }
		[DataMember(Name = "result")]
		public T Result { get; set; }
	}
}
