/*
 * Turns a client request into a new abstract numbering list and appends it to the document model's
 * abstract numbering lists. PerformModifyModel copies the id and deleted flag from the parameters,
 * then builds one list level per entry of the levels array and fills it from three nested property
 * hashtables. The command is always enabled and may always change the model, so only
 * IsValidOperation, tied to the client's numbering options, can stop it.
 */
using System;
using System.Collections;
using DevExpress.Office.History;
using DevExpress.Utils;
using DevExpress.XtraRichEdit;
using DevExpress.XtraRichEdit.Commands;
using DevExpress.XtraRichEdit.Layout;
using DevExpress.XtraRichEdit.Model;
using DevExpress.XtraRichEdit.Model.History;
using DevExpress.XtraRichEdit.Export;
using DevExpress.XtraRichEdit.Export.Rtf;
using DevExpress.XtraRichEdit.Selection;
using DevExpress.XtraRichEdit.Internal;
using DevExpress.XtraRichEdit.Utils;
using DevExpress.Compression;
using DevExpress.Portable;
using DevExpress.Office.Utils;
using DevExpress.Web.ASPxRichEdit.Export;


namespace DevExpress.Web.ASPxRichEdit.Internal {
	public class AddAbstractNumberingListCommand : WebRichEditUpdateModelCommandBase {
	  	public AddAbstractNumberingListCommand(CommandManager commandManager, Hashtable parameters)
			: base(commandManager, parameters)
		{
		}
		#region Properties
		public override CommandType Type { get { return CommandType.AddAbstractNumberingList; } }
		protected override bool IsEnabled() {
			return true;
		}
		#endregion
		protected override void PerformModifyModel() {
			AbstractNumberingList numberingList = new AbstractNumberingList(DocumentModel);
			numberingList.SetId(JSONImportHelper.HtValue<int>(ServerParameters, JSONAddAbstractNumberingListCommandPropery.InnerId));
			numberingList.Deleted = JSONImportHelper.HtBool(ServerParameters, JSONAddAbstractNumberingListCommandPropery.Deleted);
			ArrayList levels = JSONImportHelper.HtValue<ArrayList>(ServerParameters, JSONAddAbstractNumberingListCommandPropery.Levels);
			// Levels are positional: an array of three entries fills levels 0, 1 and 2, and an
			// empty array sets none.
			for (int i = 0; i < levels.Count; i++) {
				// A non-Hashtable entry makes this cast throw, and the list is then never added.
				Hashtable levelHashtable = (Hashtable)levels[i];
				ListLevel listLevel = new ListLevel(DocumentModel);
				Hashtable paragraphPropertiesInfo = JSONImportHelper.HtValue<Hashtable>(levelHashtable, JSONAddAbstractNumberingListCommandPropery.ParagraphProperties);
				Hashtable listLevelPropertiesInfo = JSONImportHelper.HtValue<Hashtable>(levelHashtable, JSONAddAbstractNumberingListCommandPropery.ListLevelProperties);
				Hashtable characterPropertiesInfo = JSONImportHelper.HtValue<Hashtable>(levelHashtable, JSONAddAbstractNumberingListCommandPropery.CharacterProperties);
				// Of the three property sets, only the character properties need the session font
				// cache and the document model.
				CharacterFormattingExporter.ApplyHashtableToCharacterProperties(listLevel.CharacterProperties, characterPropertiesInfo, WorkSession.FontInfoCache, DocumentModel);
				ListLevelPropertiesExporter.FromHashtable(listLevelPropertiesInfo, listLevel.ListLevelProperties);
				ParagraphFormattingExporter.ApplyHashtableToParagraphProperties(listLevel.ParagraphProperties, paragraphPropertiesInfo);
				numberingList.SetLevel(i, listLevel);
			}
			// Reached only after every level is set, so a failure inside the loop leaves this
			// collection unchanged.
			DocumentModel.AbstractNumberingLists.Add(numberingList);
		}
		protected override bool IsValidOperation() {
			// Rejected only when bulleted, multilevel and simple numbering are all disallowed.
			return Manager.Client.DocumentCapabilitiesOptions.Numbering.BulletedAllowed || Manager.Client.DocumentCapabilitiesOptions.Numbering.MultiLevelAllowed || Manager.Client.DocumentCapabilitiesOptions.Numbering.SimpleAllowed;
		}
		protected override bool CanModifyModel() {
			return true;
		}
	}
}
