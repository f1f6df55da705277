/*
 * Moves every paragraph touched by a range into a given numbering list and level, or strips their
 * numbering. The client sends the list index and the level index as a two-element array in the
 * state value.
 */
using System;
using System.Collections;
using DevExpress.XtraRichEdit.Commands;
using DevExpress.XtraRichEdit.Internal;
using DevExpress.XtraRichEdit.Model;

namespace DevExpress.Web.ASPxRichEdit.Internal {
	public class ApplyNumberingListCommand : WebRichEditStateBasedCommand<IntervalCommandState> {
	  	public ApplyNumberingListCommand(CommandManager commandManager, Hashtable parameters)
			: base(commandManager, parameters)
		{
		}
		#region Properties
		public override CommandType Type { get { return CommandType.ApplyNumberingList; } }
		protected override bool IsEnabled() {
			return true;
		}
		#endregion
		protected override void PerformModifyModelCore(IntervalCommandState stateObject) {
			ArrayList valueArray = (ArrayList)stateObject.Value;
			// Convert.ToInt32 accepts whatever numeric type the deserialized array element holds.
			NumberingListIndex listIndex = new NumberingListIndex(Convert.ToInt32(valueArray[0]));
			int listLevelIndex = Convert.ToInt32(valueArray[1]);
			ParagraphIndex startParagraphIndex = PieceTable.FindParagraphIndex(stateObject.Position);
			DocumentLogPosition endRunLogPosition = stateObject.Position + stateObject.Length;
			// At least one paragraph is always processed. Example: paragraphs at 0 (length 20) and
			// 20 (length 15), with position 15 and length 10, give end 25; the first ends at 20
			// and the second at 35, which stops the loop.
			while (true) {
				Paragraph paragraph = PieceTable.Paragraphs[startParagraphIndex];
				if (paragraph.IsInList())
					PieceTable.RemoveNumberingFromParagraph(paragraph);
				// Existing numbering is removed first, so either sentinel index leaves the
				// paragraph outside any list.
				if (listIndex != NumberingListIndex.ListIndexNotSetted && listIndex != NumberingListIndex.NoNumberingList)
					PieceTable.AddNumberingListToParagraph(paragraph, listIndex, listLevelIndex);
				if (paragraph.LogPosition + paragraph.Length >= endRunLogPosition)
					break;
				startParagraphIndex++;
			}
		}
		protected override bool IsValidOperation() {
			return Manager.Client.DocumentCapabilitiesOptions.Numbering.BulletedAllowed || Manager.Client.DocumentCapabilitiesOptions.Numbering.MultiLevelAllowed || Manager.Client.DocumentCapabilitiesOptions.Numbering.SimpleAllowed;
		}
		protected override bool CanModifyModel(IntervalCommandState stateObject) {
		   return PieceTable.CanEditRange(stateObject.Position, stateObject.Length);
		}
	}
}
