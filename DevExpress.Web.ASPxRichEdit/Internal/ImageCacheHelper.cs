/*
 * Tracks which image cache key in a document model belongs to each image id, recording entries as
 * images are created or deserialized and resolving ids through this map before falling back to the
 * base lookup. The map can be saved to an XML string and read back.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using System.Xml;
using DevExpress.Office.Utils;
using DevExpress.Utils;
using DevExpress.XtraRichEdit;
using DevExpress.XtraRichEdit.Model;
namespace DevExpress.Web.ASPxRichEdit.Internal {
	public class ImageCacheHelper : ImageCacheHelperBase {
		Dictionary<int, int> imageActualIdToServerIdMap;
		public ImageCacheHelper() {
			this.Reset();
		}
		public OfficeReferenceImage CreateImage(DocumentModel model, Stream stream) {
			OfficeReferenceImage result = model.CreateImage(stream);
			// A newly created image maps to its own cache key.
			this.imageActualIdToServerIdMap[result.ImageCacheKey] = result.ImageCacheKey;
			return result;
		}
		public override OfficeReferenceImage DeserializeImage(DocumentModel model, Stream stream) {
			// Predicts the key as the next cache slot: with three cached images the prediction is
			// 4, and if the base returns key 2, the entries for ids 5 up to the map count each
			// drop by one.
			int imageId = model.ImageCache.Count() + 1;
			OfficeReferenceImage result = base.DeserializeImage(model, stream);
			imageActualIdToServerIdMap[imageId] = result.ImageCacheKey;
			if(imageId != result.ImageCacheKey)
				DecrementServerIds(imageId + 1);
			return result;
		}
		void DecrementServerIds(int startIndex) {
			for(int i = startIndex; i <= imageActualIdToServerIdMap.Count; i++)
				imageActualIdToServerIdMap[i] = imageActualIdToServerIdMap[i] - 1;
		}
		public override OfficeReferenceImage GetImageByActualId(DocumentModel model, int imageId) {
			if(imageActualIdToServerIdMap.ContainsKey(imageId))
				return model.ImageCache.GetImageByKey(imageActualIdToServerIdMap[imageId]);
			else return base.GetImageByActualId(model, imageId);
		}
		public void Reset() {
			this.imageActualIdToServerIdMap = new Dictionary<int, int>();
		}
		public string SerializeImageActualIdToServerIdMap() {
			XmlSerializer serializer = new XmlSerializer(typeof(DictionaryElement[]),
				new XmlRootAttribute { ElementName = "items" });
			StringBuilder builder = new StringBuilder();
			// Each pair becomes an element holding the id as tmpId and the cache key as actualId.
			serializer.Serialize(new StringWriter(builder), this.imageActualIdToServerIdMap.Select((kv) => { return new DictionaryElement() { tmpId = kv.Key, actualId = kv.Value }; }).ToArray());
			return builder.ToString();
		}
		public void DeserializeImageTmpIdToActualMap(string str) {
			XmlSerializer serializer = new XmlSerializer(typeof(DictionaryElement[]),
				new XmlRootAttribute { ElementName = "items" });
			// Replaces the whole map with the pairs read from XML in the format written above,
			// with DTD processing prohibited.
			this.imageActualIdToServerIdMap = ((DictionaryElement[])serializer.Deserialize(SafeXml.CreateReader(new StringReader(str), DtdProcessing.Prohibit, null))).ToDictionary(i => i.tmpId, i => i.actualId);
		}
	}
}
