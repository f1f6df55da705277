/*
 * Holds a rich edit auto-correct replacement table and a case-sensitivity flag, and turns them
 * into hashtables for the client. Serialize on the settings object returns "caseSensitive" plus a
 * "dictionary" list built by the collection. That list is sorted by the text to be replaced, using
 * the same flag to choose the comparer. Each entry becomes a hashtable of "what" and "with".
 * Assign copies the flag and the items into the existing collection, and GetStateManagedObjects
 * hands that collection to the state management of the base settings class.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Web.UI;
using DevExpress.Utils;
using DevExpress.XtraRichEdit;
using System.Collections.Generic;
using System.Linq;
namespace DevExpress.Web.ASPxRichEdit {
    public class ASPxRichEditAutoCorrectReplaceInfoCollectionSettings : ASPxRichEditSettingsBase {
        ASPxRichEditAutoCorrectReplaceInfoCollection infosList;
        public ASPxRichEditAutoCorrectReplaceInfoCollectionSettings() {
            infosList = new ASPxRichEditAutoCorrectReplaceInfoCollection();
        }
        [DescriptionAttribute("Gets or sets whether to perform a case-sensitive string comparison when searching through the ASPxRichEditAutoCorrectReplaceInfoCollection‘s items."),
        DefaultValue(false), AutoFormatDisable, NotifyParentProperty(true)]
        public bool CaseSensitive {
            // Returns false when the property has not been set.
            get { return GetBoolProperty("CaseSensitive", false); }
            set { SetBoolProperty("CaseSensitive", false, value); }
        }
        [
        DescriptionAttribute("A collection of ASPxRichEditAutoCorrectReplaceInfo objects."),
        PersistenceMode(PersistenceMode.InnerProperty), MergableProperty(false), NotifyParentProperty(true),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content), AutoFormatDisable]
        public ASPxRichEditAutoCorrectReplaceInfoCollection AutoCorrectReplaceInfoCollection {
            get {
                // Recreates the collection if the field is null, so callers of this read-only
                // property never get null.
                if(infosList == null) {
                    infosList = new ASPxRichEditAutoCorrectReplaceInfoCollection();
                }
                return infosList;
            }
        }
        protected override System.Web.UI.IStateManager[] GetStateManagedObjects() {
            // Returning the collection here lets its items be tracked and restored together with
            // this settings object's own state.
            return new System.Web.UI.IStateManager[] { this.AutoCorrectReplaceInfoCollection };
        }
        protected internal Hashtable Serialize() {
            Hashtable table = new Hashtable();
            table["caseSensitive"] = CaseSensitive;
            // The flag is passed down so that the order of the entries follows the same case rule
            // the client is told to use.
            table["dictionary"] = infosList.Serialize(CaseSensitive);
            return table;
        }
        public override void Assign(PropertiesBase options) {
            base.Assign(options);
            ASPxRichEditAutoCorrectReplaceInfoCollectionSettings setting = options as ASPxRichEditAutoCorrectReplaceInfoCollectionSettings;
            if (setting != null) {
                this.CaseSensitive = setting.CaseSensitive;
                // The property is read-only, so the items are copied into the existing collection
                // instead of replacing the reference.
                this.AutoCorrectReplaceInfoCollection.Assign(setting.AutoCorrectReplaceInfoCollection);
            }
        }
    }
    public class ASPxRichEditAutoCorrectReplaceInfoCollection : Collection<ASPxRichEditAutoCorrectReplaceInfo> {
        public override void Assign(IAssignableCollection source) {
            base.Assign(source);
        }
        protected internal List<Hashtable> Serialize(bool caseSensitive) {
            List<Hashtable> table = new List<Hashtable>();
            // The comparer is ordinal either way, so the sort ignores culture. If items are added
            // as "b", "a", "A", a case-sensitive sort gives "A", "a", "b", because 'A' (65) sorts
            // before 'a' (97). An insensitive sort treats "a" and "A" as equal, and because
            // OrderBy is stable it gives "a", "A", "b".
            foreach(var item in this.OrderBy(i => i.What, caseSensitive ? (IComparer<string>)System.StringComparer.Ordinal : (IComparer<string>)System.StringComparer.OrdinalIgnoreCase)) {
                table.Add(item.Serialize());
            }
            return table;
        }
    }
    public class ASPxRichEditAutoCorrectReplaceInfo : CollectionItem {
        public ASPxRichEditAutoCorrectReplaceInfo() { }
        public ASPxRichEditAutoCorrectReplaceInfo(string what, string with)
            : this() {
            this.What = what;
            this.With = with;
        }
        [DescriptionAttribute("Gets or sets the text to be replaced."), DefaultValue(""), NotifyParentProperty(true), Localizable(false)]
        public string What {
            get { return GetStringProperty("What", ""); }
            set { SetStringProperty("What", "", value); }
        }
        [DescriptionAttribute("Gets the replacement text."), DefaultValue(""), NotifyParentProperty(true), Localizable(false)]
        public string With {
            get { return GetStringProperty("With", ""); }
            set { SetStringProperty("With", "", value); }
        }
        /// <summary>
        /// Copies What and With only when the source is of this type. Other item types get only
        /// what the base Assign copies.
        /// </summary>
        public override void Assign(CollectionItem source) {
            base.Assign(source);
            ASPxRichEditAutoCorrectReplaceInfo info = source as ASPxRichEditAutoCorrectReplaceInfo;
            if (info != null) {
                this.What = info.What;
                this.With = info.With;
            }
        }
        /// <summary>
        /// Keys are lowercase "what" and "with", the names used in each entry of the "dictionary"
        /// list.
        /// </summary>
        protected internal Hashtable Serialize() {
            Hashtable table = new Hashtable();
            table["what"] = What;
            table["with"] = With;
            return table;
        }
    }
}
