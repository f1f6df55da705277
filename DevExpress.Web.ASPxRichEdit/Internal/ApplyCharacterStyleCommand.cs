/*
 * Applies a character style, named by the client, to a range of the document, first copying the
 * style in from the preset styles if the document lacks it. The range must be editable, and the
 * client's options must allow character styles.
 */
using System;
using System.Collections;
using System.Linq;
using DevExpress.XtraRichEdit.Commands;
using DevExpress.XtraRichEdit.Commands.Internal;
using DevExpress.XtraRichEdit.Internal;
using DevExpress.XtraRichEdit.Model;

namespace DevExpress.Web.ASPxRichEdit.Internal {
	public class ApplyCharacterStyleCommand : WebRichEditStateBasedCommand<IntervalCommandState> {
		public ApplyCharacterStyleCommand(CommandManager commandManager, Hashtable parameters)
			: base(commandManager, parameters) {
		}
		public override CommandType Type { get { return CommandType.ApplyCharacterStyle; } }
		protected override bool IsEnabled() {
			return true;
		}
		protected override void PerformModifyModelCore(IntervalCommandState stateObject) {
			// A zero-length range changes nothing.
			if (stateObject.Length > 0) {
				string styleName = (string)stateObject.Value;
				int styleIndex = DocumentModel.CharacterStyles.GetStyleIndexByName(styleName);
				// A negative index means the name is not in the document yet, so a preset with
				// that name is copied in and its returned index is used.
				if(styleIndex < 0) {
					CharacterStyle presetStyle = RichEditPresetStylesHelper.PresetCharacterStyles.FirstOrDefault(s => s.StyleName == styleName);
					if(presetStyle != null) {
						styleIndex = presetStyle.Copy(DocumentModel);
						// A linked preset also brings its paragraph style, and the two copies are
						// linked before the range is styled.
						if(presetStyle.HasLinkedStyle) {
							int linkedStyleIndex = presetStyle.LinkedStyle.Copy(DocumentModel);
							DocumentModel.StyleLinkManager.CreateLink(DocumentModel.ParagraphStyles[linkedStyleIndex], DocumentModel.CharacterStyles[styleIndex]);
						}
					}
				}
				PieceTable.ApplyCharacterStyle(stateObject.Position, stateObject.Length, styleIndex, false);
			}
		}
		protected override bool IsValidOperation() {
			return Manager.Client.DocumentCapabilitiesOptions.CharacterStyleAllowed;
		}
		protected override bool CanModifyModel(IntervalCommandState stateObject) {
			return PieceTable.CanEditRange(stateObject.Position, stateObject.Length);
		}
	}
}
