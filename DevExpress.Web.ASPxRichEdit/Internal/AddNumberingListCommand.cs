/*
 * Builds a numbering list that points at an abstract numbering list by index and appends it to the
 * document model's numbering lists. Each entry of the levels array becomes either a fully
 * formatted override level or a reference level that can restart numbering, chosen by whether the
 * entry carries an inner id. The list object is created before the loop because reference levels
 * are built against it.
 */
using System;
using System.Collections;
using DevExpress.XtraRichEdit.Model;
using DevExpress.Web.ASPxRichEdit.Export;

namespace DevExpress.Web.ASPxRichEdit.Internal {
	public class AddNumberingListCommand : WebRichEditUpdateModelCommandBase {
		public AddNumberingListCommand(CommandManager commandManager, Hashtable parameters)
			: base(commandManager, parameters) {
		}
		#region Properties
		public override CommandType Type { get { return CommandType.AddNumberingList; } }
		#endregion
		protected override bool CanModifyModel() {
			return true;
		}
		protected override bool IsEnabled() {
			return true;
		}
		protected override void PerformModifyModel() {
			// The abstract list index and the id are both read from the request parameters, not
			// computed here.
			NumberingList numberingList = new NumberingList(DocumentModel, new AbstractNumberingListIndex(JSONImportHelper.HtValue<int>(ServerParameters, JSONAddAbstractNumberingListCommandPropery.AbstractNumberingListIndex)));
			numberingList.SetId(JSONImportHelper.HtValue<int>(ServerParameters, JSONAddAbstractNumberingListCommandPropery.InnerId));
			ArrayList levels = JSONImportHelper.HtValue<ArrayList>(ServerParameters, JSONAddAbstractNumberingListCommandPropery.Levels);
			for (int i = 0; i < levels.Count; i++) {
				Hashtable levelHashtable = (Hashtable)levels[i];
				// The inner id key, also used for the list id, is tested in each level entry: a
				// non-null value marks that level as an override carrying its own formatting.
				string overrideListLevelKey = JSONImportHelper.StringKey(JSONAddAbstractNumberingListCommandPropery.InnerId);
				if (levelHashtable[overrideListLevelKey] != null) {
					OverrideListLevel overrideListLevel = new OverrideListLevel(DocumentModel);
					Hashtable paragraphPropertiesInfo = JSONImportHelper.HtValue<Hashtable>(levelHashtable, JSONAddAbstractNumberingListCommandPropery.ParagraphProperties);
					Hashtable listLevelPropertiesInfo = JSONImportHelper.HtValue<Hashtable>(levelHashtable, JSONAddAbstractNumberingListCommandPropery.ListLevelProperties);
					Hashtable characterPropertiesInfo = JSONImportHelper.HtValue<Hashtable>(levelHashtable, JSONAddAbstractNumberingListCommandPropery.CharacterProperties);
					CharacterFormattingExporter.ApplyHashtableToCharacterProperties(overrideListLevel.CharacterProperties, characterPropertiesInfo, WorkSession.FontInfoCache, DocumentModel);
					ListLevelPropertiesExporter.FromHashtable(listLevelPropertiesInfo, overrideListLevel.ListLevelProperties);
					ParagraphFormattingExporter.ApplyHashtableToParagraphProperties(overrideListLevel.ParagraphProperties, paragraphPropertiesInfo);
					numberingList.SetLevel(i, overrideListLevel);
				} else {
					// Without an inner id the level only refers to position i of this list, and
					// the request supplies whether to override the start and the new start value.
					NumberingListReferenceLevel overrideReference = new NumberingListReferenceLevel(numberingList, i);
					overrideReference.SetOverrideStart(JSONImportHelper.HtBool(levelHashtable, JSONAddAbstractNumberingListCommandPropery.OverrideStart));
					overrideReference.NewStart = JSONImportHelper.HtValue<int>(levelHashtable, JSONAddAbstractNumberingListCommandPropery.NewStart);
					numberingList.SetLevel(i, overrideReference);
				}
			}
			// Appended only after every level is set, so a failure in the loop leaves the
			// numbering lists unchanged.
			DocumentModel.NumberingLists.Add(numberingList);
		}
	}
}
