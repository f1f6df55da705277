/*
 * Converts a rich-edit document model to and from nested Hashtable and ArrayList structures, keyed
 * by small integers or JSON property enums, for exchange with a client-side editor.
 * DocumentModelExporter.ToHashtable builds the top-level document by calling one exporter per
 * part, all sharing one WebCaches object. It does not export the main piece table's text itself:
 * it queues that table into webCaches.AdditionalPieceTables. PieceTableExporter.ToHashtable then
 * exports a position range of a piece table. Import runs the other way: document-level parts are
 * restored first, and piece table content is rebuilt inside a BeginUpdate/EndUpdate pair.
 */
using System.Collections;
using System.Collections.Generic;
using DevExpress.Office.Utils;
using DevExpress.Utils;
using DevExpress.XtraRichEdit.Utils;
using DevExpress.XtraRichEdit.Model;
using DevExpress.Office.History;
using DevExpress.Office.Layout;
using DevExpress.Office.Model;
using DevExpress.Web.ASPxRichEdit.Export;
using DevExpress.Web.ASPxRichEdit.Import;
using DevExpress.Web.ASPxRichEdit.Internal;
using System;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using DevExpress.XtraRichEdit;
using DevExpress.XtraRichEdit.Import;

namespace DevExpress.Web.ASPxRichEdit.Export {
    using System.Drawing;
    public static class DocumentModelExporter {
        /// <summary>
        /// Result keys run from 0 to 11, one per document part. Key 7 is present only when
        /// loadWholeContent is false. The cache tables inside webCaches are filled as a side effect
        /// of the calls below.
        /// </summary>
        public static Hashtable ToHashtable(bool loadWholeContent, DocumentModel documentModel, WebCaches webCaches) {
            Hashtable result = new Hashtable();
            
            result.Add(0, DocumentPropertiesExporter.ToHashtable(documentModel, webCaches.fontInfoCache, webCaches.ColorModelInfoCache, webCaches.ShadingInfoCache));
            result.Add(1, StylesExporter.ToHashtable(documentModel, webCaches));
            result.Add(2, ExportHelper.ToArrayList(documentModel.Sections, (Section section) => {
                return SectionExporter.ToHashtable(section);
            }));
            result.Add(3, ExportHelper.ToArrayList(documentModel.AbstractNumberingLists, (AbstractNumberingList list) => {
                return AbstractNumberingListExporter.ToHashtable(list, webCaches);
            }));
            result.Add(4, ExportHelper.ToArrayList(documentModel.NumberingLists, (NumberingList list) => {
                return NumberingListExporter.ToHashtable(list, webCaches);
            }));
            result.Add(5, HeaderExporter.ToHashtable(documentModel, webCaches.AdditionalPieceTables));
            result.Add(6, FooterExporter.ToHashtable(documentModel, webCaches.AdditionalPieceTables));
            result.Add(8, ImageCacheExporter.ToArrayList(documentModel, webCaches.ImageHelper, webCaches.MapMetafileImageToMaxSize));
            // The main piece table's content is not placed in the result. A load request is
            // appended to webCaches.AdditionalPieceTables instead. A full load passes only the
            // 4096 argument; a partial load passes 0 and 262144 as well.
            if(loadWholeContent) {
                webCaches.AdditionalPieceTables.Add(new LoadPieceTableParameters(null, documentModel.MainPieceTable, 4096));
            } else {
                // The work session's numbering list templates are sent only on a partial load,
                // under key 7.
                result.Add(7, ExportHelper.ToArrayList(webCaches.WorkSession.NumberingListTemplates, (AbstractNumberingList list) => {
                    return AbstractNumberingListExporter.ToHashtable(list, webCaches);
                }));
                webCaches.AdditionalPieceTables.Add(new LoadPieceTableParameters(null, documentModel.MainPieceTable, 0, 262144, 4096));
            }

            result.Add(9, PalleteCollorsExporter.ToHashtable(documentModel.Palette));
            result.Add(10, ThemeDrawingColorCollectionExporter.ToHashtable(documentModel.OfficeTheme.Colors));
            result.Add(11, CompatibilitySettingsExporter.ToHashtable(documentModel.CompatibilitySettings));
            return result;
        }

        /// <summary>
        /// Restores five parts in a fixed order: document properties, styles, abstract numbering
        /// lists, numbering lists, then images. Sections, headers, footers, palette, theme colors
        /// and compatibility settings are not read here.
        /// </summary>
        public static void ImportFromHashtable(DocumentModel documentModel, Hashtable jsonDocumentModel, WebCaches webCaches) {
            DocumentPropertiesExporter.FromHashtable(documentModel, JSONImportHelper.HtValue<Hashtable>(jsonDocumentModel, JSONDocumentModelProperty.DocumentProperties), webCaches);
            StylesExporter.FromHashtable(documentModel, JSONImportHelper.HtValue<Hashtable>(jsonDocumentModel, JSONDocumentModelProperty.Styles), webCaches);
            AbstractNumberingListExporter.FromHashtable(documentModel, JSONImportHelper.HtValue<ArrayList>(jsonDocumentModel, JSONDocumentModelProperty.AbstractNumberingLists), webCaches);
            NumberingListExporter.FromHashtable(documentModel, JSONImportHelper.HtValue<ArrayList>(jsonDocumentModel, JSONDocumentModelProperty.NumberingLists), webCaches);
            ImageCacheExporter.FromArrayList(documentModel, webCaches, JSONImportHelper.HtValue<ArrayList>(jsonDocumentModel, JSONDocumentModelProperty.Images));
        }
    }
    public static class PalleteCollorsExporter {
        /// <summary>
        /// Exports palette entries 0 through 62 inclusive, 63 in all. Each is keyed by its index as
        /// a string and stored as an ARGB integer, so palette[5] becomes the entry "5" →
        /// palette[5].ToArgb().
        /// </summary>
        public static Hashtable ToHashtable(Palette palette) {
            Hashtable result = new Hashtable();
            for(int i = 0; i <= 62; i++) {
                result.Add(i.ToString(), palette[i].ToArgb());
            }
            return result;
        }
    }
    class ImageCacheExporter {
        /// <summary>
        /// Image ids are probed from 1 upward. The loop stops at the first id for which
        /// GetImageByActualId returns null, so ids are expected to be contiguous: if id 3 is
        /// missing, images 4 and later are not exported.
        /// </summary>
        public static ArrayList ToArrayList(DocumentModel model, ImageCacheHelperBase imageHelper, Dictionary<int, Size> mapMetafileImageToMaxSize) {
            ArrayList result = new ArrayList();
            int id = 1;
            OfficeReferenceImage image = imageHelper.GetImageByActualId(model, id);
            while(image != null) {
                string imageCode;
                SizeInt size;
                // Any exception while encoding or sizing one image is caught. That image then gets
                // the empty placeholder and the minimum size, and the loop carries on with the
                // next id.
                try {
                    imageCode = Convert.ToBase64String(getImageBytes(model, image, mapMetafileImageToMaxSize));
                    // The size is taken from SizeInTwips, not from the pixel size of the encoded
                    // bytes.
                    size = new SizeInt((image).SizeInTwips);
                } catch {
                    imageCode = CacheImageInfo.EmptyImageBase64;
                    size = CacheImageInfo.MinImgSize;
                }
                // Only the id, the base64 data and the size are set; the two other constructor
                // arguments are null.
                result.Add(new CacheImageInfo(id, null, imageCode, null, size).ToHashtable());
                image = imageHelper.GetImageByActualId(model, ++id);
            }
            return result;
        }

        /// <summary>
        /// An EMF or WMF image is rasterized only when mapMetafileImageToMaxSize has an entry for
        /// its cache key. Otherwise JPEG stays JPEG, and every other format, including metafiles
        /// without an entry, is encoded as PNG.
        /// </summary>
        static byte[] getImageBytes(DocumentModel documentModel, OfficeReferenceImage image, Dictionary<int, Size> mapMetafileImageToMaxSize) {
            if((image.RawFormat == OfficeImageFormat.Emf || image.RawFormat == OfficeImageFormat.Wmf) && mapMetafileImageToMaxSize.ContainsKey(image.ImageCacheKey))
                return convertVectorImageToBytes(documentModel, image, mapMetafileImageToMaxSize[image.ImageCacheKey]);
            return image.GetImageBytes(image.RawFormat == OfficeImageFormat.Jpeg ? OfficeImageFormat.Jpeg : OfficeImageFormat.Png);
        }

        /// <summary>
        /// The target size is the mapped size in model units, converted to pixels and scaled by the
        /// image's native resolution over 96. For example, a width of 200 pixels at 144 dpi gives
        /// 200 * 144 / 96 = 300. The cast truncates any fraction.
        /// </summary>
        static byte[] convertVectorImageToBytes(DocumentModel documentModel, OfficeImage image, Size size) {
            int width = (int)(documentModel.UnitConverter.ModelUnitsToPixels(size.Width) * image.NativeImage.HorizontalResolution / 96.0f);
            int height = (int)(documentModel.UnitConverter.ModelUnitsToPixels(size.Height) * image.NativeImage.VerticalResolution / 96.0f);
            // Math.Max keeps the bitmap at least as large as the image's own pixel size, so a
            // smaller mapped size never shrinks it.
            var img = XtraPrinting.Native.ImageHelper.CreateTileBitmap(image.NativeImage, new Size(Math.Max(width, image.SizeInPixels.Width), Math.Max(height, image.SizeInPixels.Height)), true);
            using(var stream = new MemoryStream()) {
                img.Save(stream, ImageFormat.Png);
                return stream.ToArray();
            }
        }

        /// <summary>
        /// A null list is a no-op. Each entry must be a Hashtable that CacheImageInfo.FromHashtable
        /// can read. Each entry is inserted into the model as it is read.
        /// </summary>
        public static void FromArrayList(DocumentModel model, WebCaches webCaches, ArrayList jsonCache) {
            if(jsonCache != null) {
                foreach(Hashtable img in jsonCache) {
                    ((CacheImageInfo)CacheImageInfo.FromHashtable(img)).InsertToModel(model, webCaches);
                }
            }
        }
    }

    public static class PieceTableExporter {

        /// <summary>
        /// Keys 3 (chunks) and 4 (paragraphs) are always filled for the requested range. Keys 0, 1,
        /// 2 and 5 are added only when startPosition is 0. Bookmarks, fields, tables and range
        /// permissions for the whole piece table therefore go out once, with the first range.
        /// </summary>
        public static Hashtable ToHashtable(PieceTable pieceTable, WebCaches webCache, int startPosition, int length, int maxChunkLength) {
            Hashtable result = new Hashtable();
            if(startPosition == 0) {
                result[0] = ExportHelper.ToArrayList(pieceTable.Bookmarks, (Bookmark bookmark) => {
                    return BookmarkExporter.ToHashtable(bookmark);
                });
                // Fields are ordered by the start of their code, so the list follows document
                // order rather than collection order.
                result[1] = ExportHelper.ToArrayList(pieceTable.Fields.OrderBy((f) => f.Code.Start),  (Field field) => {
                    return FieldExporter.ToHashtable(field);
                });
                // Sort by nested level to simplify cell count calculation(in js)
                result[2] = ExportHelper.ToArrayList(pieceTable.Tables.OrderBy((t) => t.NestedLevel).ThenBy((t) => t.Index),  (Table table) => {
                    return TableExporter.ToHashtable(table, webCache.TableRowPropertiesCache, webCache.TableCellPropertiesCache, webCache);
                });
                result[5] = ExportHelper.ToArrayList(pieceTable.RangePermissions,  (RangePermission rangePermission) => {
                    return RangePermissionExporter.ToHashtable(rangePermission);
                });
            }
            // The same start position is used for both chunks and paragraphs, so the two lists
            // cover the same range.
            DocumentLogPosition pos = new DocumentLogPosition(startPosition);
            result[3] = new ChunkCollector(webCache.CharacterFormattingExporter, pieceTable, pos, length, maxChunkLength, webCache.AdditionalPieceTables).Chunks;
            result[4] = ParagraphsExporter.ToHashtableList(webCache.ParagraphFormattingExporter, pieceTable, pos, length);
            return result;
        }

        /// <summary>
        /// Runs all changes inside a single BeginUpdate/EndUpdate on the owning document model.
        /// Sections, paragraphs and chunks are imported first, so the text exists before fields,
        /// tables, bookmarks and range permissions are attached to it. allPieceTables is passed on
        /// to the importer for lookups across piece tables.
        /// </summary>
        public static void FromHashtable(DocumentModel documentModel, PieceTable pieceTable, Hashtable jsonPieceTable, 
            WebCaches webCaches, ArrayList jsonSections, Dictionary<int, PieceTable> allPieceTables) {
            pieceTable.DocumentModel.BeginUpdate();
            MainStructuresImporter imp = new MainStructuresImporter(allPieceTables, pieceTable, webCaches);
            imp.Import(jsonSections,
                JSONImportHelper.HtValue<ArrayList>(jsonPieceTable, JSONEnumLoadPieceTable.Paragraphs),
                JSONImportHelper.HtValue<ArrayList>(jsonPieceTable, JSONEnumLoadPieceTable.Chunks)
                );

            foreach(Hashtable jsonField in JSONImportHelper.HtValue<ArrayList>(jsonPieceTable, JSONEnumLoadPieceTable.Fields)) {
                FieldExporter.FromHashtable(jsonField, pieceTable);
            }
            // After the fields are added, every field's Index is renumbered to its position in
            // pieceTable.Fields. Three fields become 0, 1 and 2, whatever indexes they had before.
            int i = 0;
            foreach(var f in pieceTable.Fields) {
                f.Index = i++;
            }
            foreach(Hashtable jsonTable in JSONImportHelper.HtValue<ArrayList>(jsonPieceTable, JSONEnumLoadPieceTable.Tables)) {
                TableExporter.FromHashtable(jsonTable, pieceTable, webCaches);
            }
            foreach(Hashtable jsonBookmark in JSONImportHelper.HtValue<ArrayList>(jsonPieceTable, JSONEnumLoadPieceTable.Bookmarks)) {
                BookmarkExporter.FromHashtable(jsonBookmark, pieceTable);
            }
            foreach(Hashtable jsonRangePermission in JSONImportHelper.HtValue<ArrayList>(jsonPieceTable, JSONEnumLoadPieceTable.RangePermissions)) {
                RangePermissionExporter.FromHashtable(jsonRangePermission, pieceTable);
            }
            pieceTable.DocumentModel.EndUpdate();
        }
    }

    public static class ProtectionPropertiesExporter {
        /// <summary>
        /// Booleans, integers and byte arrays are written through separate helpers. The two enum
        /// values are stored as their integer values.
        /// </summary>
        public static Hashtable ToHashtable(DocumentProtectionProperties source) {
            Hashtable res = new Hashtable();
            res.HtBool(JSONDocumentProtectionPropertiesProperty.EnforceProtection, source.EnforceProtection);
            res.HtAdd(JSONDocumentProtectionPropertiesProperty.ProtectionType, (int)source.ProtectionType);
            res.HtAdd(JSONDocumentProtectionPropertiesProperty.HashAlgorithmType, (int)source.HashAlgorithmType);
            res.HtAdd(JSONDocumentProtectionPropertiesProperty.HashIterationCount, source.HashIterationCount);
            res.HtBytes(JSONDocumentProtectionPropertiesProperty.PasswordHash, source.PasswordHash);
            res.HtBytes(JSONDocumentProtectionPropertiesProperty.PasswordPrefix, source.PasswordPrefix);
            res.HtBytes(JSONDocumentProtectionPropertiesProperty.Word2003PasswordHash, source.Word2003PasswordHash);
            res.HtBytes(JSONDocumentProtectionPropertiesProperty.OpenOfficePasswordHash, source.OpenOfficePasswordHash);
            return res;            
        }
        /// <summary>
        /// Reads the same keys that ToHashtable writes and overwrites every listed property of
        /// prop. The enums are read back with HtValue into their enum types.
        /// </summary>
        public static void FromHashtable(Hashtable source, DocumentProtectionProperties prop) {
            prop.EnforceProtection = JSONImportHelper.HtBool(source, JSONDocumentProtectionPropertiesProperty.EnforceProtection);
            prop.ProtectionType = JSONImportHelper.HtValue<DocumentProtectionType>(source, JSONDocumentProtectionPropertiesProperty.ProtectionType);
            prop.HashAlgorithmType = JSONImportHelper.HtValue<HashAlgorithmType>(source, JSONDocumentProtectionPropertiesProperty.HashAlgorithmType);
            prop.HashIterationCount = JSONImportHelper.HtValue<int>(source, JSONDocumentProtectionPropertiesProperty.HashIterationCount);
            prop.PasswordHash = JSONImportHelper.HtBytes(source, JSONDocumentProtectionPropertiesProperty.PasswordHash);
            prop.PasswordPrefix = JSONImportHelper.HtBytes(source, JSONDocumentProtectionPropertiesProperty.PasswordPrefix);
            prop.Word2003PasswordHash = JSONImportHelper.HtBytes(source, JSONDocumentProtectionPropertiesProperty.Word2003PasswordHash);
            prop.OpenOfficePasswordHash = JSONImportHelper.HtBytes(source, JSONDocumentProtectionPropertiesProperty.OpenOfficePasswordHash);
        }
    }
    public static class RangePermissionExporter {
        /// <summary>
        /// Keys 0 through 3 hold the start position as an int, the length, the user name and the
        /// group.
        /// </summary>
        public static Hashtable ToHashtable(RangePermission rangePermission) {
            Hashtable rangePermissionHashtable = new Hashtable();
            rangePermissionHashtable.Add(0, rangePermission.Start.ToInt());
            rangePermissionHashtable.Add(1, rangePermission.Length);
            rangePermissionHashtable.Add(2, rangePermission.UserName);
            rangePermissionHashtable.Add(3, rangePermission.Group);
            return rangePermissionHashtable;
        }

        /// <summary>
        /// The end position is computed as start + length, so a start of 10 with a length of 5
        /// gives a range from 10 to 15. The permission is added to the piece table only after its
        /// user name and group are set.
        /// </summary>
        public static void FromHashtable(Hashtable hashtable, PieceTable pieceTable) {
            int start = JSONImportHelper.HtValue<int>(hashtable, JSONRangePermissionProperty.Start);
            int length = JSONImportHelper.HtValue<int>(hashtable, JSONRangePermissionProperty.Length);
            RangePermission rp = new RangePermission(pieceTable, new DevExpress.XtraRichEdit.Model.DocumentLogPosition(start), new DocumentLogPosition(start + length));
            rp.UserName = JSONImportHelper.HtString(hashtable, JSONRangePermissionProperty.UserName, true);
            rp.Group = JSONImportHelper.HtString(hashtable, JSONRangePermissionProperty.Group, true);
            pieceTable.RangePermissions.Add(rp);
        }
    }
}
