/*
 * Numbering options whose three list capabilities, Bulleted, MultiLevel and Simple, are kept in a
 * RichEditOptionsStateManager reached through ISettingsWithExternalStateManager rather than in the
 * base class. Each property reads and writes the manager under its own name and falls back to
 * DocumentCapability.Default when nothing is stored. Because the state lives in this manager,
 * other code can handle list availability through the interface without knowing this class.
 */
using System.ComponentModel;
using DevExpress.Web.ASPxRichEdit.Internal;
using DevExpress.XtraSpellChecker.Native;
using DevExpress.XtraRichEdit;
using DevExpress.Web.ASPxRichEdit.Internal.SpellChecker;
namespace DevExpress.Web.ASPxRichEdit {
    public class ASPxRichEditNumberingSettings : NumberingOptions, ISettingsWithExternalStateManager {
        RichEditOptionsStateManager ISettingsWithExternalStateManager.StateManager {
            get { return stateManager; }
        }
        [
        DescriptionAttribute("Gets or sets the availability of operations with bulleted lists in the document.")]
        public override DocumentCapability Bulleted {
            // The key string must match the one in the setter. A mismatch would make written
            // values invisible to reads, which would keep returning Default.
            get { return stateManager.GetPropertyValue<DocumentCapability>("Bulleted", DocumentCapability.Default); }
            set { stateManager.SetPropertyValue<DocumentCapability>("Bulleted", DocumentCapability.Default, value); }
        }
        [
        DescriptionAttribute("Gets or sets the availability of operations with multilevel lists in the document.")]
        public override DocumentCapability MultiLevel {
            get { return stateManager.GetPropertyValue<DocumentCapability>("MultiLevel", DocumentCapability.Default); }
            set { stateManager.SetPropertyValue<DocumentCapability>("MultiLevel", DocumentCapability.Default, value); }
        }
        [
        DescriptionAttribute("Gets or sets the availability of operations with simple numbered lists in the document.")]
        public override DocumentCapability Simple {
            get { return stateManager.GetPropertyValue<DocumentCapability>("Simple", DocumentCapability.Default); }
            set { stateManager.SetPropertyValue<DocumentCapability>("Simple", DocumentCapability.Default, value); }
        }
        /// <summary>
        /// Initialized with the field, so it exists before any property or the interface member is
        /// used.
        /// </summary>
        RichEditOptionsStateManager stateManager = new RichEditOptionsStateManager();
    }
}
