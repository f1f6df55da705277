/*
 * Holds one client's editor settings together with per-session bookkeeping. That bookkeeping
 * records which piece tables the client has loaded and maps temporary image ids to actual ones.
 * Both collections are created in the constructor and set back to their starting state by Reset.
 * Each can also be written to a string and rebuilt from it: the id set as a comma list, the image
 * map as XML.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml.Serialization;
using System.Linq;
using System.IO;

namespace DevExpress.Web.ASPxRichEdit.Internal {
    public class WorkSessionClient  {
		public string WorkDirectory;
		public bool ReadOnly;
        public ASPxRichEditBehaviorSettings RichEditBehaviorOptions;
        public DevExpress.XtraRichEdit.DocumentCapabilitiesOptions DocumentCapabilitiesOptions;
        public ASPxRichEditSpellCheckerSettings SpellCheckerOptions;
        public ASPxRichEditExportSettings ExportOptions;
        public ASPxRichEditAuthenticationSettings AuthenticationOptions;
        public WorkSessionClient(
          string workDirectory, bool readOnly,
            ASPxRichEditBehaviorSettings behavior,
            DevExpress.XtraRichEdit.DocumentCapabilitiesOptions documentCapabilities,
            ASPxRichEditSpellCheckerSettings spellChecker,
            ASPxRichEditExportSettings export,
            ASPxRichEditAuthenticationSettings authentication
			) {
			WorkDirectory = workDirectory;
            ReadOnly = readOnly;
            RichEditBehaviorOptions = behavior;
            DocumentCapabilitiesOptions = documentCapabilities;
            SpellCheckerOptions = spellChecker;
            ExportOptions = export;
            AuthenticationOptions = authentication;

			// Both collections must exist before Reset runs, because Reset clears them in place.
			LoadedPieceTableIds = new HashSet<Int32>();
			ImageTmpIdToActualMap = new Dictionary<Int32, Int32>();
			Reset();
		}
		public HashSet<Int32> LoadedPieceTableIds { get; set; }
		public Dictionary<Int32, Int32> ImageTmpIdToActualMap { get; set; }
        /// <summary>
        /// Leaves the id set as exactly {0}, so piece table 0 counts as loaded after every reset,
        /// and empties the image map.
        /// </summary>
        public void Reset() {
			LoadedPieceTableIds.Clear();
			LoadedPieceTableIds.Add(0);
			ImageTmpIdToActualMap.Clear();
		}
		/// <summary>
		/// For the set {0, 3} this returns 0,3; HashSet does not promise an order, so the ids may
		/// be listed in another order.
		/// </summary>
		public String serializeLoadedPieceTableIds() {
			return String.Join(",", LoadedPieceTableIds);
		}
		/// <summary>
		/// Adds to the current set without clearing it, and HashSet ignores repeats, so parsing 0,3
		/// into {0} leaves {0, 3}. Each piece goes through Int32.Parse, which throws
		/// FormatException on an empty piece such as the one an empty input string yields.
		/// </summary>
		public void deserializeLoadedPieceTableIds(String str) {
			foreach(String subItemId in str.Split(new String[] { "," }, StringSplitOptions.None)) {
				LoadedPieceTableIds.Add(Int32.Parse(subItemId));
			}
		}
		public String serializeImageTmpIdToActualMap() {
			XmlSerializer serializer = new XmlSerializer(typeof(DictionaryElement[]), 
                new XmlRootAttribute() { ElementName = "items" });
			StringBuilder ss = new StringBuilder();
			// The map {5 to 12} is written as an items root holding one DictionaryElement element
			// whose tmpId and actualId attributes are 5 and 12.
			serializer.Serialize(new StringWriter(ss), ImageTmpIdToActualMap.Select(kv => {
				return new DictionaryElement() { tmpId = kv.Key, actualId = kv.Value };
			}).ToArray());
			return ss.ToString();
		}
		public void deserializeImageTmpIdToActualMap(String str) {
            XmlSerializer deserializer = new XmlSerializer(typeof(DictionaryElement[]), 
                new XmlRootAttribute() { ElementName = "items" });
			// Replaces the map with a new dictionary rather than merging into it; ToDictionary
			// throws ArgumentException if two elements share a tmpId.
			ImageTmpIdToActualMap = ((DictionaryElement[])deserializer.Deserialize(new StringReader(str)))
				.ToDictionary(i => i.tmpId, i => i.actualId);
		}
    }
	/// <summary>
	/// XML shape of one image map entry; the XmlAttribute marks write both ids as attributes rather
	/// than as child elements.
	/// </summary>
	public class DictionaryElement {
		[XmlAttribute()]
		public Int32 tmpId;
		[XmlAttribute()]
		public Int32 actualId;
    }
}
