/*
 * Character formatting detail options whose mask, Val, is kept in a RichEditOptionsStateManager
 * reached through ISettingsWithExternalStateManager instead of in the base class. Val defaults to
 * Mask.UseAll, so a manager with no stored value reports every formatting part as used.
 */
using System.ComponentModel;
using DevExpress.Web.ASPxRichEdit.Internal;
using DevExpress.XtraSpellChecker.Native;
using DevExpress.XtraRichEdit;
using DevExpress.Web.ASPxRichEdit.Internal.SpellChecker;
namespace DevExpress.Web.ASPxRichEdit {
    public class ASPxRichEditCharacterFormattingDetailedSettings : CharacterFormattingDetailedOptions, ISettingsWithExternalStateManager {
        RichEditOptionsStateManager ISettingsWithExternalStateManager.StateManager {
            get { return stateManager; }
        }
        [
        DefaultValue(CharacterFormattingDetailedOptions.Mask.UseAll)]
        protected internal override CharacterFormattingDetailedOptions.Mask Val {
            get { return stateManager.GetPropertyValue<Mask>("Val", Mask.UseAll); }
            set { stateManager.SetPropertyValue<Mask>("Val", Mask.UseAll, value); }
        }
        /// <summary>
        /// Initialized with the field, so Val can be read before any value has been set.
        /// </summary>
        RichEditOptionsStateManager stateManager = new RichEditOptionsStateManager();
    }
}
