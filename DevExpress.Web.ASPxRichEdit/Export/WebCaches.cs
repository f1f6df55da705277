/*
 * Gathers every cache used while sending a document to the client or reading it back: colours,
 * shading, character, paragraph and list-level formatting, table row and cell properties, and
 * fonts. ToHashtable writes them into one hashtable keyed by JSONCachesDataProperty ids, together
 * with any sub-documents queued in AdditionalPieceTables. FromHashtable restores them into a
 * DocumentModel. The shading cache and the character cache are built on the same
 * ColorModelInfoCache instance, so the colour indexes they record all point into one table. On
 * import, colours and shading are loaded and their JSON-to-model index maps filled before any
 * formatting entry is restored with this instance passed in.
 */
#region Using Directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using DevExpress.Office;
using DevExpress.Office.Model;
using DevExpress.Web.ASPxRichEdit.Internal;
using DevExpress.XtraRichEdit.Model;

#endregion

namespace DevExpress.Web.ASPxRichEdit.Export {
	/// <summary>
	/// The parameterless constructor passes null for the piece-table id set, font cache, model,
	/// session and image helper.
	/// </summary>
	public class WebCaches {
		public MaskedCharacterPropertiesCache CharacterFormattingExporter { get; private set; }
		public DocumentModel documentModel;
		public WebFontInfoCache fontInfoCache;
		readonly RichEditWorkSession workSession;
		readonly ImageCacheHelperBase imageHelper;
		public ColorModelInfoCache ColorModelInfoCache;
		/// <summary>
		/// Maps each key of the imported JSON colour cache to the index that the model's
		/// ColorModelInfoCache.AddItem returned for it. FromHashtable fills this map.
		/// </summary>
		public Dictionary<int, int> MapJsonToModelColorInfoCache;
		/// <summary>
		/// Does the same for shading entries, mapping each JSON key to the index the model's
		/// shading cache returned.
		/// </summary>
		public Dictionary<int, int> MapJsonToModelShadingInfoCache;
		public ShadingInfoCache ShadingInfoCache;
		public ParagraphFormattingExporter ParagraphFormattingExporter;
		public ListLevelPropertiesCache ListLevelFormattingExporter;
		public TableRowPropertiesCache TableRowPropertiesCache;
		public TableCellPropertiesCache TableCellPropertiesCache;
		/// <summary>
		/// Piece tables queued for the next ToHashtable call, which writes them out as
		/// sub-documents.
		/// </summary>
		public List<LoadPieceTableParameters> AdditionalPieceTables;
		/// <summary>
		/// Ids of piece tables already sent. The set is supplied by the caller, and ToHashtable
		/// adds to it, so its contents carry over between calls that share it.
		/// </summary>
		HashSet<int> loadedPieceTableIds;
		public WebCaches() : this(null, null, null, null, null) { }
		public WebCaches(HashSet<int> loadedPieceTableIds, WebFontInfoCache fontInfoCache, DocumentModel documentModel, RichEditWorkSession workSession, ImageCacheHelperBase imageHelper) {
			this.loadedPieceTableIds = loadedPieceTableIds;
			this.workSession = workSession;
			this.imageHelper = imageHelper;
			this.documentModel = documentModel;
			this.fontInfoCache = fontInfoCache;
			// The colour cache is created first because the shading cache and the character
			// formatting cache are both constructed with it.
			ColorModelInfoCache = new ColorModelInfoCache();
			ShadingInfoCache = new ShadingInfoCache(ColorModelInfoCache);
			CharacterFormattingExporter = new MaskedCharacterPropertiesCache(fontInfoCache, ColorModelInfoCache, ShadingInfoCache);
			ParagraphFormattingExporter = new ParagraphFormattingExporter(this);
			ListLevelFormattingExporter = new ListLevelPropertiesCache();
			TableRowPropertiesCache = new TableRowPropertiesCache();
			TableCellPropertiesCache = new TableCellPropertiesCache();
			AdditionalPieceTables = new List<LoadPieceTableParameters>();
			MapJsonToModelColorInfoCache = new Dictionary<int, int>();
			MapJsonToModelShadingInfoCache = new Dictionary<int, int>();
		}
		/// <summary>
		/// Read through workSession on every access, so it needs an instance constructed with a
		/// session.
		/// </summary>
		public Dictionary<int, Size> MapMetafileImageToMaxSize { get { return workSession.MapMetafileImageToMaxSize; } }
		public ImageCacheHelperBase ImageHelper { get { return imageHelper; } }
		public RichEditWorkSession WorkSession { get { return workSession; } }
		/// <summary>
		/// Builds the full cache payload. Sub-documents are written first, the formatting caches
		/// are optionally rebuilt from the model, and fonts are added only when the client reports
		/// its font cache length.
		/// </summary>
		public Hashtable ToHashtable(bool forceIncludeAllFonts, bool getAllCaches, int? clientFontInfoCacheLength) {
			Hashtable htSubDocuments = new Hashtable();
			for (int i = 0; i < AdditionalPieceTables.Count; i++) {
				LoadPieceTableParameters loadPTParams = AdditionalPieceTables[i];
				PieceTable pieceTable = loadPTParams.PieceTable;
				// A main piece table is always written. Any other piece table is written only if
				// its id is not yet in loadedPieceTableIds, and recording the id stops it from
				// being sent again. Each entry holds the document info type at key 0, the piece
				// table's parameters at key 1 and the parent piece table id at key 2.
				if (pieceTable.IsMain || (!loadedPieceTableIds.Contains(pieceTable.Id))) {
					loadedPieceTableIds.Add(pieceTable.Id);
					htSubDocuments.Add(pieceTable.Id, new Hashtable()
						{
							{ 0, (int)ExportHelper.GetDocumentInfoType(pieceTable) },
							{ 1, loadPTParams.ToHashtable(this) },
							{ 2, loadPTParams.ParentPieceTableId }
						});
				}
			}
			// With getAllCaches and a model, both exporter caches are emptied and every model
			// entry is registered again under its own index. Model character entry 3 therefore
			// appears as key 3 in the output.
			if (documentModel != null && getAllCaches) {
				CharacterFormattingExporter.Cache.Clear();
				ParagraphFormattingExporter.Cache.Clear();
				for (int i = 0; i < documentModel.Cache.CharacterFormattingCache.Count; i++) {
					CharacterFormattingExporter.RegisterItem(i, documentModel.Cache.CharacterFormattingCache[i]);
				}
				for (int i = 0; i < documentModel.Cache.ParagraphFormattingCache.Count; i++) {
					ParagraphFormattingExporter.RegisterItem(i, documentModel.Cache.ParagraphFormattingCache[i]);
				}
			}
			// Keys are turned into strings with StringKey. The row and cell caches go through
			// getFinalHashtable, while the others expose their Cache directly.
			Hashtable htStyles = new Hashtable() {
					{ JSONImportHelper.StringKey(JSONCachesDataProperty.CharacterPropertiesCache), CharacterFormattingExporter.Cache },
					{ JSONImportHelper.StringKey(JSONCachesDataProperty.ParagraphPropertiesCache), ParagraphFormattingExporter.Cache },
					{ JSONImportHelper.StringKey(JSONCachesDataProperty.ListLevelPropertiesCache), ListLevelFormattingExporter.Cache },
					{ JSONImportHelper.StringKey(JSONCachesDataProperty.TableRowPropertiesCache), TableRowPropertiesCache.getFinalHashtable() },
					{ JSONImportHelper.StringKey(JSONCachesDataProperty.TableCellPropertiesCache), TableCellPropertiesCache.getFinalHashtable() },
					{ JSONImportHelper.StringKey(JSONCachesDataProperty.SubDocuments), htSubDocuments },
					{ JSONImportHelper.StringKey(JSONCachesDataProperty.ColorModelInfoCache), ColorModelInfoCache.Cache },
					{ JSONImportHelper.StringKey(JSONCachesDataProperty.ShadingInfoCache), ShadingInfoCache.Cache }
				};
			// The font cache is exported only when a client length is given, and it is stored
			// under the literal string key "6" rather than through StringKey.
			if (clientFontInfoCacheLength.HasValue) {
				Hashtable htClientFontInfoCache = fontInfoCache.ToHashtable(clientFontInfoCacheLength.Value, forceIncludeAllFonts);
				htStyles.Add(6.ToString(), htClientFontInfoCache);
			}
			return htStyles;
		}
		/// <summary>
		/// Returns the colour, shading, character, paragraph and table caches plus the full font
		/// cache, requested with length 0 and forced inclusion. Sub-documents and the list-level
		/// cache are left out.
		/// </summary>
		public Hashtable ToHashtablePresetStyles() {
			Hashtable htStyles = new Hashtable() {
				{ JSONImportHelper.StringKey(JSONCachesDataProperty.ColorModelInfoCache), ColorModelInfoCache.Cache },
				{ JSONImportHelper.StringKey(JSONCachesDataProperty.ShadingInfoCache), ShadingInfoCache.Cache },
				{ JSONImportHelper.StringKey(JSONCachesDataProperty.CharacterPropertiesCache), CharacterFormattingExporter.Cache },
				{ JSONImportHelper.StringKey(JSONCachesDataProperty.ParagraphPropertiesCache), ParagraphFormattingExporter.Cache },
				{ JSONImportHelper.StringKey(JSONCachesDataProperty.TableRowPropertiesCache), TableRowPropertiesCache.getFinalHashtable() },
				{ JSONImportHelper.StringKey(JSONCachesDataProperty.TableCellPropertiesCache), TableCellPropertiesCache.getFinalHashtable() },
				{ JSONImportHelper.StringKey(JSONCachesDataProperty.FontInfoCache), fontInfoCache.ToHashtable(0, true)},
			};
			return htStyles;
		}
		/// <summary>
		/// Replaces the contents of cache with the entries of from. Keys go through
		/// Convert.ToInt32, so a string key such as "12" becomes 12. Each value is cast to
		/// Hashtable, and a value of any other type throws.
		/// </summary>
		static void PushHashtableToExporter(Dictionary<int, Hashtable> cache, Hashtable from) {
			cache.Clear();
			foreach (DictionaryEntry item in from) {
				cache.Add(Convert.ToInt32(item.Key), (Hashtable)item.Value);
			}
		}
		public void FromHashtable(Hashtable hashtable, WebCaches webCaches, DocumentModel documentModel) {
			Hashtable htCharacterFormattingCache = JSONImportHelper.HtValue<Hashtable>(hashtable, JSONCachesDataProperty.CharacterPropertiesCache);
			Hashtable htParagraphFormattingCache = JSONImportHelper.HtValue<Hashtable>(hashtable, JSONCachesDataProperty.ParagraphPropertiesCache);
			Hashtable htListLevelPropertiesCache = JSONImportHelper.HtValue<Hashtable>(hashtable, JSONCachesDataProperty.ListLevelPropertiesCache);
			Hashtable htTableRowPropertiesCache = JSONImportHelper.HtValue<Hashtable>(hashtable, JSONCachesDataProperty.TableRowPropertiesCache);
			Hashtable htTableCellPropertiesCache = JSONImportHelper.HtValue<Hashtable>(hashtable, JSONCachesDataProperty.TableCellPropertiesCache);
			Hashtable htColorModelInfoCache = JSONImportHelper.HtValue<Hashtable>(hashtable, JSONCachesDataProperty.ColorModelInfoCache);
			Hashtable htShadingInfoCache = JSONImportHelper.HtValue<Hashtable>(hashtable, JSONCachesDataProperty.ShadingInfoCache);
			Hashtable htFontInfoCache = JSONImportHelper.HtValue<Hashtable>(hashtable, JSONCachesDataProperty.FontInfoCache);

			// Colours and shading are imported first, so the index maps are complete before the
			// formatting entries are restored with this instance.
			PushHashtableToExporter(ColorModelInfoCache.Cache, htColorModelInfoCache);
			PushHashtableToExporter(ShadingInfoCache.Cache, htShadingInfoCache);
			// Entries are added to the model in ascending JSON key order. The map records the
			// model index that AddItem returns for each JSON key.
			foreach (var cacheItem in this.ColorModelInfoCache.Cache.OrderBy(ht => ht.Key)) {
				ColorModelInfo unit = ColorModelInfoExporter.FromHashtable(cacheItem.Value, documentModel);
				MapJsonToModelColorInfoCache.Add(cacheItem.Key, documentModel.Cache.ColorModelInfoCache.AddItem(unit));
			}
			foreach (var cacheItem in this.ShadingInfoCache.Cache.OrderBy(ht => ht.Key)) {
				DevExpress.XtraRichEdit.Model.ShadingInfo unit = ShadingInfoExporter.FromHashtable(cacheItem.Value, documentModel);
				MapJsonToModelShadingInfoCache.Add(cacheItem.Key, documentModel.Cache.ShadingInfoCache.AddItem(unit));
			}
			PushHashtableToExporter(CharacterFormattingExporter.Cache, htCharacterFormattingCache);
			PushHashtableToExporter(ParagraphFormattingExporter.Cache, htParagraphFormattingCache);
			PushHashtableToExporter(ListLevelFormattingExporter.Cache, htListLevelPropertiesCache);
			// After the font cache is imported, its inner table must hold exactly as many entries
			// as the JSON font cache, otherwise an exception is thrown.
			fontInfoCache.ImportFromHashtable(htFontInfoCache);
			if (htFontInfoCache.Count != fontInfoCache.InnerCacheTable.Count)
				throw new Exception("Importing: fontInfoCache.InnerCacheTable.Count != jsonFontInfoCache.Count");

			// ParagraphFormatting
			foreach (var cacheItem in ParagraphFormattingExporter.Cache.OrderBy(ht => ht.Key)) {
				// Keys are walked in ascending order. A key below the model's count overwrites
				// that existing entry in place. Any other key builds a new entry and appends it,
				// so it lands at the next index. Example: with 5 model entries and JSON keys 0 to
				// 6, keys 0 to 4 are restored in place, keys 5 and 6 are appended, and both counts
				// end at 7.
				if (cacheItem.Key < documentModel.Cache.ParagraphFormattingCache.Count) {
					ParagraphFormattingBase unit = documentModel.Cache.ParagraphFormattingCache[cacheItem.Key];
					ParagraphFormattingExporter.RestoreInfo(cacheItem.Value, unit, this);
				} else {
					ParagraphFormattingBase unit = new ParagraphFormattingBase(documentModel.MainPieceTable, documentModel, 0, 0);
					ParagraphFormattingExporter.RestoreInfo(cacheItem.Value, unit, this);
					documentModel.Cache.ParagraphFormattingCache.UnsecureAddItem(unit);
				}
			}
			// Throws if the two counts differ. With 8 model entries but only 5 JSON entries, 5 !=
			// 8 and the import fails.
			if (ParagraphFormattingExporter.Cache.Count != documentModel.Cache.ParagraphFormattingCache.Count)
				throw new Exception("Importing: ParagraphFormattingCache.Cache.Count != documentModel.Cache.ParagraphFormattingCache.Count");

			// Restores character formatting the same way as paragraph formatting, through the
			// static MaskedCharacterPropertiesCache.RestoreInfo, which also receives the model.
			foreach (var cacheItem in CharacterFormattingExporter.Cache.OrderBy(ht => ht.Key)) {
				if (cacheItem.Key < documentModel.Cache.CharacterFormattingCache.Count) {
					CharacterFormattingBase unit = documentModel.Cache.CharacterFormattingCache[cacheItem.Key];
					MaskedCharacterPropertiesCache.RestoreInfo(cacheItem.Value, unit, this, documentModel);
				} else {
					CharacterFormattingBase unit = new CharacterFormattingBase(documentModel.MainPieceTable, documentModel, 0, 0);
					MaskedCharacterPropertiesCache.RestoreInfo(cacheItem.Value, unit, this, documentModel);
					documentModel.Cache.CharacterFormattingCache.UnsecureAddItem(unit);
				}
			}
			if (CharacterFormattingExporter.Cache.Count != documentModel.Cache.CharacterFormattingCache.Count)
				throw new Exception(string.Format("Importing: CharacterFormattingExporter.Cache.Count({0}) != documentModel.Cache.CharacterFormattingCache.Count({1})",
					CharacterFormattingExporter.Cache.Count, documentModel.Cache.CharacterFormattingCache.Count));

			// TableRowProperties
			string[] strKeys = new string[htTableRowPropertiesCache.Count];
			// Keys are copied into a string array, so any non-string key makes CopyTo throw. They
			// are then sorted numerically, putting "10" after "9", because AddItem is given no key
			// and the order alone decides where each item goes.
			htTableRowPropertiesCache.Keys.CopyTo(strKeys, 0);
			strKeys = strKeys.OrderBy(i => Convert.ToInt32(i)).ToArray();
			for (int i = 0; i < strKeys.Length; i++) {
				// Each row entry becomes a new TableRowProperties on the main piece table, wrapped
				// in an exporter before it is added to the cache.
				TableRowProperties items = new TableRowProperties(documentModel.MainPieceTable);
				TableRowPropertiesExporter.FromHashtable((Hashtable)htTableRowPropertiesCache[strKeys[i]], items);
				TableRowPropertiesExporter propertiesExporter = new TableRowPropertiesExporter(items);
				TableRowPropertiesCache.AddItem(propertiesExporter);
			}

			// TableCellProperties
			strKeys = new string[htTableCellPropertiesCache.Count];
			// No sorting is needed here, because each cell entry is added with its key converted
			// to an int and passed explicitly.
			htTableCellPropertiesCache.Keys.CopyTo(strKeys, 0);
			for (int i = 0; i < strKeys.Length; i++) {
				string key = strKeys[i];
				TableCellPropertiesCache.AddToHashtableCache(
					Convert.ToInt32(key), (Hashtable)htTableCellPropertiesCache[key]);
			}
		}
	}
}
