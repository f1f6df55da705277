/*
 * Produces one JavaScript text that carries the editor's localized interface strings. The
 * registered delegate ignores its argument and joins five statements in a fixed order. The first
 * calls the client styles manager with gallery headers. Three more assign dialog titles, alert
 * texts and other labels onto the client dialog list, and the last assigns localized preset style
 * names. Each piece is a Hashtable turned into JSON and ends with a semicolon and a newline, so
 * the pieces join without separators, and all strings are read from the localizers on every call
 * rather than at registration.
 */
using DevExpress.Web.ASPxRichEdit.Localization;
using DevExpress.Web.Internal;
using DevExpress.Web.Localization;
using System.Collections;
using System.Collections.Generic;
using System.Text;

namespace DevExpress.Web.ASPxRichEdit.Internal {
    public sealed class RichEditLocalizationCustomWebResourceHandlerProvider : ICustomWebResourceHandlerProvider {
        /// <summary>
        /// The handler key is RichEditLocalization; Dictionary.Add throws if that key is already
        /// present.
        /// </summary>
        void ICustomWebResourceHandlerProvider.RegisterCustomWebResourceHandlers(Dictionary<string, DevExpress.Utils.Function<string, string>> handlers) {
            handlers.Add("RichEditLocalization", GetLocalizationDelegate());
        }
        static DevExpress.Utils.Function<string, string> GetLocalizationDelegate() {
            return new DevExpress.Utils.Function<string, string>(
                p => {
                    // Each appended piece is a complete statement with its own terminator, so the
                    // order of the appends is the order the statements appear in the script.
                    StringBuilder sb = new StringBuilder();
                    sb.Append(GetGalleryHeaders());
                    sb.Append(GetDialogTitles());
                    sb.Append(GetAlertDialogTexts());
                    sb.Append(GetDialogOtherLabels());
                    sb.Append(GetLocalizedPresetStylesNames());
                    return sb.ToString();
                }
            );
        }
        /// <summary>
        /// Wraps the JSON in a method call rather than an assignment, so the headers arrive as that
        /// call's argument. The integer keys 6, 7 and 8 are written as they stand and paired with
        /// the character, paragraph and table style captions.
        /// </summary>
        static string GetGalleryHeaders() {
            return "__aspxRichEdit.StylesManager.populateGalleryHeaders(" +
                HtmlConvertor.ToJSON(new Hashtable() {
                    { 6, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.CharacterStyles) },
                    { 7, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.ParagraphStyles) },
                    { 8, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.GroupTableToolsDesignTableStyles) }
                }) +
                ");\n";
        }
        /// <summary>
        /// String keys name each dialog, and each is paired with its localized caption. Hashtable
        /// keeps no insertion order, so the JSON properties can come out in any order. Unlike the
        /// preset names below, this ToJSON call uses its default options.
        /// </summary>
        static string GetDialogTitles() {
            return "ASPxClientRichEdit.ASPxRichEditDialogList.Titles=" +
                HtmlConvertor.ToJSON(new Hashtable() {
                    { "Columns", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.ColumnsTitle)},
                    { "Error", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.ErrorTitle)},
                    { "Font", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.FontTitle) },
                    { "InsertTable", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.InsertTableTitle) },
                    { "InsertTableCells", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.InsertTableCellsTitle) },
                    { "DeleteTableCells", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.DeleteTableCellsTitle) },
                    { "SplitTableCells", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.SplitTableCellsTitle) },
                    { "TableProperties", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.TablePropertiesTitle) },
                    { "BorderShading", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.BorderShadingTitle) },
                    { "InsertMergeField", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.InsertMergeFieldTitle) },
                    { "ExportRange", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.ExportRangeTitle) },
                    { "Bookmark", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.BookmarkTitle) },
                    { "FindReplace", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.FindReplaceTitle) },
                    { "InsertImage", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.InsertImageTitle) },
                    { "OpenFile", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.OpenFileTitle) },
                    { "PageSetup", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.PageSetupTitle) },
                    { "Paragraph", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.ParagraphTitle) },
                    { "SaveAsFile", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.SaveAsFileTitle) },
                    { "BulletedAndNumbering", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.BulletedAndNumberingTitle) },
                    { "CustomizeNumberedList", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.CustomizeNumberedListTitle) },
                    { "CustomizeBulletedList", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.CustomizeBulletedListTitle) },
                    { "CustomizeOutlineNumbered", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.CustomizeOutlineNumberedTitle) },
                    { "Hyperlink", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.HyperlinkTitle) },
                    { "Tabs", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.TabsTitle) },
                    { "Symbols", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.SymbolsTitle) },
                    { "Spelling", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.SpellingTitle) },
                    { "Information", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.InformationTitle) },
                    { "Warning", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.WarningTitle) },
                    { "Layout", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.Layout) }
                }) +
                ";\n";
        }
        /// <summary>
        /// The integer keys are not in numeric order here, and Hashtable would not keep any order
        /// anyway, so only the pairing of key to text carries meaning. Key 9 comes from the shared
        /// ASPxperienceLocalizer rather than the rich edit localizer.
        /// </summary>
        static string GetAlertDialogTexts() {
            return "ASPxClientRichEdit.ASPxRichEditDialogList.AlertTexts=" +
                HtmlConvertor.ToJSON(new Hashtable() {
                    { 3, string.Format(ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.ClipboardAccessDeniedError), RenderUtils.Browser.Platform.IsMacOS ? "Command" : "Ctrl") },
                    { 12, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.ClipboardAccessDeniedErrorTouch) },
                    { 0, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.ModelIsChangedError) },
                    { 2, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.OpeningAndOverstoreImpossibleError) },
                    { 13, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.CantSaveToEmptyPathError) },
                    { 4, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.InnerExceptionsError) },
                    { 5, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.AuthExceptionsError) },
                    { 1, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.SessionHasExpiredError) },
                    { 6, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.CantOpenDocumentError) },
                    { 7, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.CantSaveDocumentError) },
                    { 8, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.DocVariableExceptionError) },
                    { 14, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.InsertContentFromServerExceptionError) },
                    { 9, ASPxperienceLocalizer.GetString(ASPxperienceStringId.SessionStorageRemoved) },
                    { 10, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.InvalidDocumentFormatError) },
                    { 11, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.SpellingCheckCompletedInformation) },
                    { 15, ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.LoadPictureError) }
                }) +
                ";\n";
        }
        /// <summary>
        /// Same shape as the titles: plain string keys to localized texts, serialized with ToJSON's
        /// default options.
        /// </summary>
        static string GetDialogOtherLabels() {
            return "ASPxClientRichEdit.ASPxRichEditDialogList.OtherLabels=" +
                HtmlConvertor.ToJSON(new Hashtable() {
                    { "None", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.OtherLabels_None) },
                    { "All", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.OtherLabels_All) },
                    { "ConfirmToRewriteExistingFile", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.OtherLabels_ConfirmToRewriteExistingFile) },
                    { "FindNoResult", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.FindReplace_NoResult) },
                    { "FindTooLongResult", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.FindReplace_TooLongResult) },
                    { "ReplaceAllNotify", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.FindReplace_ReplaceAllNotify) },
                    { "NoSpellingSuggestions", ASPxRichEditLocalizer.GetString(ASPxRichEditStringId.Spelling_NoSpellingSuggestions) }
                }) +
                ";\n";
        }
        /// <summary>
        /// Collects the stored name of every preset style, mapped to its localized name, from the
        /// character, paragraph and table lists into one flat table.
        /// </summary>
        static string GetLocalizedPresetStylesNames() {
            Hashtable localizedPresetStylesNamesHashtable = new Hashtable();
            // Compact, double-quoted JSON, the same settings
            // RichEditCustomWebResourceHandlerProvider uses for the preset styles themselves.
            var options = new JSONOptions(true, false, false);
            options.UseFormatting = false;
            options.UseDoubleQuotesMark = true;
            foreach(DevExpress.XtraRichEdit.Model.CharacterStyle style in RichEditPresetStylesHelper.PresetCharacterStyles) {
                // Hashtable.Add throws ArgumentException on a repeated key, so a style name must
                // be unique across all three preset lists, not only within its own kind. For
                // example, a character style and a paragraph style both named Heading would stop
                // the whole handler.
                localizedPresetStylesNamesHashtable.Add(style.StyleName, style.LocalizedStyleName);
            }
            foreach(DevExpress.XtraRichEdit.Model.ParagraphStyle style in RichEditPresetStylesHelper.PresetParagraphStyles) {
                localizedPresetStylesNamesHashtable.Add(style.StyleName, style.LocalizedStyleName);
            }
            foreach(DevExpress.XtraRichEdit.Model.TableStyle style in RichEditPresetStylesHelper.PresetTableStyles) {
                localizedPresetStylesNamesHashtable.Add(style.StyleName, style.LocalizedStyleName);
            }
            return "__aspxRichEdit.StylesManager.presetStylesLocalizedNames=" +
                HtmlConvertor.ToJSON(localizedPresetStylesNamesHashtable, options) +
                ";\n";
        }
    }
}
