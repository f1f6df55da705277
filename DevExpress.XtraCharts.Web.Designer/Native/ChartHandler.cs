/*
 * Serves the chart designer's requests to a path ending in DXXCD.axd, choosing the work by the
 * actionKey parameter. For "chart", the URL-decoded JSON in arg becomes a ChartLayout, which is
 * rendered to a PNG and returned as base64 along with the indexes of incompatible views. For
 * "fieldList", a data source in the static dataSources dictionary is looked up by id, and its
 * properties at the requested path are returned. Both replies are wrapped in JsonResultWrapper and
 * written as JSON, while RequestRecipient decides which requests this subscriber claims.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Web;
using System.Runtime.Serialization.Json;
using DevExpress.Web;
using System.Xml;
using DevExpress.XtraCharts.Native;
using DevExpress.Web.Internal;
using DevExpress.Utils;
using System.Drawing;
using DevExpress.XtraReports.Native.Data;
using DevExpress.XtraPrinting.Native.WebClientUIControl.DataContracts;
using DevExpress.Data.Browsing;
using DevExpress.Data.Browsing.Design;
using System.Runtime.InteropServices;
using System.Web.UI;
using DevExpress.XtraCharts.Web.Designer;

namespace DevExpress.XtraCharts.Web.Designer.Native {
	/// <summary>
	/// Reply body for a chart render: the PNG as base64, plus the indexes from
	/// GetIndexesOfIncompatibleViews.
	/// </summary>
	public class RenderedChart {
		public string Image { get;set; }
		public int[] Indexes { get;set; }
	}
	public class ChartHandler : IHttpModuleSubscriber {
		/// <summary>
		/// Shared by every request; a fieldList lookup succeeds only for sources stored here under
		/// the id the client sends. For an unknown id, this method writes nothing after clearing
		/// the response.
		/// </summary>
		public static Dictionary<string, object> dataSources = new Dictionary<string, object>();

		private bool IsCorrectRequestPath(string path) {
			return path.EndsWith("DXXCD.axd", StringComparison.OrdinalIgnoreCase);
		}
		private bool IsCorrectAction(string actionKeyValue) {
			return actionKeyValue == "chart" || actionKeyValue == "fieldList";
		}
		public void ProcessRequest() {
			HttpContext context = HttpContext.Current;
			var request = context.Request;
			var response = context.Response;
			response.Clear();
			// Both branches decode arg the same way: URL-decode it, take its UTF-8 bytes, then
			// read them with maximal quotas so that large payloads are not cut off by the reader's
			// default limits.
			if(request["actionKey"] == "chart") {
				string json = HttpUtility.UrlDecode(request["arg"]);
				byte[] bytes = Encoding.UTF8.GetBytes(json);
				ChartLayout chartLayout = new ChartLayout();
				DataContractJsonSerializer jsonSerializerChart = new DataContractJsonSerializer(typeof(ChartLayout));
				using(XmlDictionaryReader reader = JsonReaderWriterFactory.CreateJsonReader(bytes, 0, bytes.Length, Encoding.UTF8, XmlDictionaryReaderQuotas.Max, null)) {
					chartLayout = (ChartLayout)jsonSerializerChart.ReadObject(reader, false);
					// A chart contract of exactly "{}" skips rendering, so no body is written for
					// it.
					if(chartLayout.Chart != "{}")
						using(var chart = PreviewChartContainer.CreateFromContract(chartLayout))
						using(var bitmp = chart.CreateBitmap()) {
							using(MemoryStream ms = new MemoryStream()) {
								bitmp.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
								// GetBuffer can return more bytes than were written, so only the
								// first ms.Length bytes are encoded; the same applies at the later
								// GetString calls.
								string image = Convert.ToBase64String(ms.GetBuffer(), 0, (int)ms.Length);
								int[] indexes = chart.GetIndexesOfIncompatibleViews();
								var result = new JsonResultWrapper<RenderedChart> { Success = true, Result = new RenderedChart() { Image = image, Indexes = indexes }};

								DataContractJsonSerializer jsonSerializerResult = new DataContractJsonSerializer(typeof(JsonResultWrapper<RenderedChart>));
								using(MemoryStream stream = new MemoryStream()) {
									jsonSerializerResult.WriteObject(stream, result);
									var s = Encoding.UTF8.GetString(stream.GetBuffer(), 0, (int)stream.Length);
									response.StatusCode = 200;
									response.Write(s);
									response.ContentType = "application/json";
									// Response.End finishes the request here, so the rest of the
									// pipeline does not run for it.
									response.End();
								}
							}
						}
				}
			} else if(request["actionKey"] == "fieldList") {
				string json = HttpUtility.UrlDecode(request["arg"]);
				byte[] bytes = Encoding.UTF8.GetBytes(json);
				DataContractJsonSerializer jsonSerializerFieldList = new DataContractJsonSerializer(typeof(FieldListRequest));
				using(XmlDictionaryReader reader = JsonReaderWriterFactory.CreateJsonReader(bytes, 0, bytes.Length, Encoding.UTF8, XmlDictionaryReaderQuotas.Max, null)) {
					var fieldListRequest = (FieldListRequest)jsonSerializerFieldList.ReadObject(reader, false);
					if(fieldListRequest.Id != null) {
						object dataSource;
						if(dataSources.TryGetValue(fieldListRequest.Id, out dataSource)) {
							var client = new DataContextServiceBase();
							DataContextOptions options = new DataContextOptions(true, false);
							GetPropertiesEventArgs e = null;
							using(var provider = new DataSortedPropertiesProvider(client.CreateDataContext(options), client)) {
								// The properties arrive through the callback, which stores its
								// args in e; the next line then reads e.Properties.
								provider.GetListItemProperties(dataSource, fieldListRequest.DataMember, (_, args) => e = args);
								// Both list-typed and complex properties get IsList set to true,
								// so a nested object property is also sent as a list node.
								// Specifics is sent as text.
								FieldListNode[] fields = e.Properties.Select(x => new FieldListNode() { Name = x.Name, DisplayName = x.DisplayName, IsList = x.IsListType || x.IsComplex, Specifics = x.Specifics.ToString() }).ToArray();
								
								var result = new JsonResultWrapper<FieldListNode[]> { Success = true, Result = fields };
								DataContractJsonSerializer jsonSerializerResult = new DataContractJsonSerializer(typeof(JsonResultWrapper<FieldListNode[]>));
								using(MemoryStream stream = new MemoryStream()) {
									jsonSerializerResult.WriteObject(stream, result);
									var res = Encoding.UTF8.GetString(stream.GetBuffer(), 0, (int)stream.Length);
									response.StatusCode = 200;
									response.Write(res);
									response.ContentType = "application/json";
									response.End();
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Claims a request only when the path ends with DXXCD.axd in any letter case and actionKey
		/// is exactly "chart" or "fieldList". Any other value, including a missing key, is not
		/// claimed.
		/// </summary>
		public bool RequestRecipient(HttpRequest request, RequestEvent requestEvent) {
			return IsCorrectRequestPath(request.Path) && IsCorrectAction(request["actionKey"]);
		}
	}
}
