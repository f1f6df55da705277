/*
 * Registers two named web resource handlers, each a delegate from a string argument to a string
 * result. The image loading handler returns a URL resolved once, at registration. The preset style
 * handler builds a JSON text of the editor's preset character, paragraph and table styles each
 * time it runs.
 */
using DevExpress.Web;
using DevExpress.Web.ASPxRichEdit.Export;
using DevExpress.Web.Internal;
using DevExpress.XtraRichEdit.Model;
using System.Collections;
using System.Collections.Generic;

namespace DevExpress.Web.ASPxRichEdit.Internal {
    public sealed class RichEditCustomWebResourceHandlerProvider : ICustomWebResourceHandlerProvider {
        /// <summary>
        /// Dictionary.Add throws ArgumentException if either key is already in the dictionary, so
        /// no other provider may register these names into the same one.
        /// </summary>
        void ICustomWebResourceHandlerProvider.RegisterCustomWebResourceHandlers(Dictionary<string, DevExpress.Utils.Function<string, string>> handlers) {
            handlers.Add("ImageLoadingUrl", GetImageLoadingUrlResourceDelegate(ResourceManager.GetResourceUrl(null, typeof(ASPxRichEdit), "DevExpress.Web.ASPxRichEdit.Images.reImageLoading.gif")));
            handlers.Add("RichEditDefaultFontsAndPresetStyles", GetPresetStylesResourceDelegate());
        }
        static DevExpress.Utils.Function<string, string> GetImageLoadingUrlResourceDelegate(string imageLoadingUrl) {
            return new DevExpress.Utils.Function<string, string>(
                p => {
                    return imageLoadingUrl;
                }
            );
        }
        static DevExpress.Utils.Function<string, string> GetPresetStylesResourceDelegate() {
            return new DevExpress.Utils.Function<string, string>(
                p => {
                    Hashtable result = new Hashtable();
                    // A new cache set is made on every call and shared by all three exporters,
                    // then read at key 5 after they have run, so nothing carries over between
                    // calls.
                    WebCaches webCaches = new WebCaches(null, new Export.WebFontInfoCache(), null, null, null);
                    result.Add(0, ExportHelper.ToArrayList(RichEditPresetStylesHelper.PresetCharacterStyles, style => CharacterStyleExporter.ToHashtable(style, webCaches.CharacterFormattingExporter)));
                    result.Add(1, ExportHelper.ToArrayList(RichEditPresetStylesHelper.PresetParagraphStyles, style => ParagraphStyleExporter.ToHashtable(style, webCaches.CharacterFormattingExporter, webCaches.ParagraphFormattingExporter)));
                    result.Add(2, ExportHelper.ToArrayList(RichEditPresetStylesHelper.PresetTableStyles, style => TableStyleExporter.ToHashtable(style, webCaches)));
                    result.Add(5, webCaches.ToHashtablePresetStyles());
                    // Compact output with double-quoted strings.
                    var options = new JSONOptions(true, false, false);
                    options.UseFormatting = false;
                    options.UseDoubleQuotesMark = true;
                    return HtmlConvertor.ToJSON(result, options);
                }
            );
        }
    }
}
