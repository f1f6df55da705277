// Stand-in for DevExpress.Web list editors (ListEditItem, ListEditItemCollection, ASPxComboBox, ASPxListBox, ASPxCheckBoxList, ASPxRadioButtonList): <select>, check boxes and radio buttons whose items and selection are kept in view state.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace DevExpress.Web
{
    public class ListEditItem
    {
        private string _text;
        private bool _selected;

        public ListEditItem() { }
        public ListEditItem(string text) : this(text, text) { }
        public ListEditItem(string text, object value) { _text = text; Value = value; }

        // Without a Text the item shows its Value.
        public string Text
        {
            get { return _text ?? (Value == null ? "" : Convert.ToString(Value, CultureInfo.CurrentCulture)); }
            set { _text = value; }
        }

        [TypeConverter(typeof(StringConverter))]
        public object Value { get; set; }

        // In a single-selection editor selecting an item unselects the others.
        public bool Selected
        {
            get { return _selected; }
            set
            {
                _selected = value;
                if (value && Collection != null) Collection.OnItemSelected(this);
            }
        }

        internal ListEditItemCollection Collection { get; set; }

        public override string ToString() { return Text; }
    }

    public class ListEditItemCollection : System.Collections.ObjectModel.Collection<ListEditItem>
    {
        private readonly ASPxListEdit _owner;

        public ListEditItemCollection(ASPxListEdit owner) { _owner = owner; }

        public ListEditItem Add(string text)
        {
            ListEditItem item = new ListEditItem(text);
            Add(item);
            return item;
        }

        public ListEditItem Add(string text, object value)
        {
            ListEditItem item = new ListEditItem(text, value);
            Add(item);
            return item;
        }

        // Matches equal values, or values whose text forms are equal (a bound Integer 5 and "5").
        public ListEditItem FindByValue(object value)
        {
            foreach (ListEditItem item in this)
            {
                if (Equals(item.Value, value)) return item;
                if (item.Value != null && value != null
                    && Convert.ToString(item.Value, CultureInfo.InvariantCulture) == Convert.ToString(value, CultureInfo.InvariantCulture)) return item;
            }
            return null;
        }

        public ListEditItem FindByText(string text)
        {
            return this.FirstOrDefault(i => i.Text == text);
        }

        internal void OnItemSelected(ListEditItem item)
        {
            if (_owner.MultiSelect) return;
            foreach (ListEditItem other in this) if (!ReferenceEquals(other, item)) other.Selected = false;
        }

        protected override void InsertItem(int index, ListEditItem item)
        {
            base.InsertItem(index, item);
            item.Collection = this;
            if (item.Selected) OnItemSelected(item);
        }

        protected override void SetItem(int index, ListEditItem item)
        {
            base.SetItem(index, item);
            item.Collection = this;
            if (item.Selected) OnItemSelected(item);
        }
    }

    // The base of the list editors: Items (from markup, code or DataSource/DataSourceID with
    // TextField/ValueField) and the selection, both kept in view state. Inputs post item indexes.
    public abstract class ASPxListEdit : ASPxEdit
    {
        private readonly ListEditItemCollection _items;
        private bool _bound;

        protected ASPxListEdit() { _items = new ListEditItemCollection(this); }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public ListEditItemCollection Items { get { return _items; } }

        internal virtual bool MultiSelect { get { return false; } }

        public object DataSource { get; set; }

        public string DataSourceID
        {
            get { return (string)ViewState["DataSourceID"] ?? ""; }
            set { ViewState["DataSourceID"] = value; }
        }

        public string TextField
        {
            get { return (string)ViewState["TextField"] ?? ""; }
            set { ViewState["TextField"] = value; }
        }

        public string ValueField
        {
            get { return (string)ViewState["ValueField"] ?? ""; }
            set { ViewState["ValueField"] = value; }
        }

        public int SelectedIndex
        {
            get
            {
                for (int i = 0; i < _items.Count; i++) if (_items[i].Selected) return i;
                return -1;
            }
            set
            {
                foreach (ListEditItem item in _items) item.Selected = false;
                if (value >= 0 && value < _items.Count) _items[value].Selected = true;
            }
        }

        public ListEditItem SelectedItem
        {
            get { int i = SelectedIndex; return i < 0 ? null : _items[i]; }
            set { SelectedIndex = value == null ? -1 : _items.IndexOf(value); }
        }

        public override object Value
        {
            get { ListEditItem item = SelectedItem; return item == null ? null : item.Value; }
            set { SelectedItem = _items.FindByValue(value); }
        }

        // Binding replaces the items; a DataBind without DataSource or DataSourceID keeps them.
        protected override void OnDataBinding(EventArgs e)
        {
            base.OnDataBinding(e);
            IEnumerable data = DataSource != null ? DataHelper.Items(DataSource, null)
                : DataSourceID.Length > 0 ? DataHelper.Select(this, DataSourceID, null) : null;
            if (data == null) return;
            _items.Clear();
            foreach (object row in data)
            {
                object value = ValueField.Length > 0 ? DataHelper.Eval(row, ValueField) : null;
                object text = TextField.Length > 0 ? DataHelper.Eval(row, TextField) : value;
                if (text == null && ValueField.Length == 0) text = row;
                string s = text == null ? "" : Convert.ToString(text, CultureInfo.CurrentCulture);
                _items.Add(new ListEditItem(s, ValueField.Length > 0 ? value : s));
            }
            _bound = true;
        }

        // As with data-bound controls, a DataSourceID list binds itself on the first request.
        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            if (!_bound && DataSourceID.Length > 0 && Page != null && !Page.IsPostBack && _items.Count == 0) DataBind();
            if (MultiSelect && Page != null && InputEnabled) Page.RegisterRequiresPostBack(this);
        }

        protected override object SaveViewState()
        {
            object[] items = _items.Select(i => (object)new object[] { i.Text, DataHelper.Storable(i.Value), i.Selected }).ToArray();
            return new object[] { base.SaveViewState(), items };
        }

        protected override void LoadViewState(object savedState)
        {
            object[] pair = savedState as object[];
            if (pair == null) { base.LoadViewState(savedState); return; }
            base.LoadViewState(pair[0]);
            _items.Clear();
            foreach (object[] i in (object[])pair[1])
                _items.Add(new ListEditItem((string)i[0], i[1]) { Selected = (bool)i[2] });
        }

        // The posted values are item indexes.
        protected override bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string[] posted = postCollection.GetValues(postDataKey) ?? new string[0];
            if (!MultiSelect && posted.Length == 0) return false;
            HashSet<int> chosen = new HashSet<int>();
            foreach (string p in posted)
            {
                int i;
                if (int.TryParse(p, NumberStyles.Integer, CultureInfo.InvariantCulture, out i)) chosen.Add(i);
            }
            bool changed = false;
            for (int i = 0; i < _items.Count; i++)
            {
                if (_items[i].Selected != chosen.Contains(i)) changed = true;
                if (!chosen.Contains(i)) _items[i].Selected = false;
            }
            foreach (int i in chosen) if (i >= 0 && i < _items.Count) _items[i].Selected = true;
            return changed;
        }

        internal static string Index(int i) { return i.ToString(CultureInfo.InvariantCulture); }
    }

    // <select>.
    public class ASPxComboBox : ASPxListEdit
    {
        /// <summary>
        /// The stub writes a native select. DevExpress's combo box instead renders a text input
        /// with a drop-down button and a popup item list, driven by client script.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            AddInputAttributes(writer, null);
            writer.RenderBeginTag(HtmlTextWriterTag.Select);
            RenderOptions(this, writer);
            writer.RenderEndTag();
        }

        internal static void RenderOptions(ASPxListEdit edit, HtmlTextWriter writer)
        {
            for (int i = 0; i < edit.Items.Count; i++)
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Value, Index(i));
                if (edit.Items[i].Selected) writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected");
                writer.RenderBeginTag(HtmlTextWriterTag.Option);
                writer.WriteEncodedText(edit.Items[i].Text);
                writer.RenderEndTag();
            }
        }
    }

    /// <summary>
    /// Only Single and Multiple exist here; DevExpress's ListEditSelectionMode also has
    /// CheckColumn.
    /// </summary>
    public enum ListEditSelectionMode { Single, Multiple }

    // <select size="Rows">, with "multiple" when SelectionMode is Multiple.
    public class ASPxListBox : ASPxListEdit
    {
        public ListEditSelectionMode SelectionMode
        {
            get { object o = ViewState["SelectionMode"]; return o == null ? ListEditSelectionMode.Single : (ListEditSelectionMode)o; }
            set { ViewState["SelectionMode"] = value; }
        }

        public int Rows
        {
            get { object o = ViewState["Rows"]; return o == null ? 8 : (int)o; }
            set { ViewState["Rows"] = value; }
        }

        internal override bool MultiSelect { get { return SelectionMode == ListEditSelectionMode.Multiple; } }

        public IList<ListEditItem> SelectedItems { get { return Items.Where(i => i.Selected).ToList(); } }

        /// <summary>
        /// The stub writes a native select whose size is Rows. DevExpress's list box instead
        /// renders its own scrollable item list, driven by client script.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            AddInputAttributes(writer, null);
            writer.AddAttribute(HtmlTextWriterAttribute.Size, Index(Rows));
            if (MultiSelect) writer.AddAttribute(HtmlTextWriterAttribute.Multiple, "multiple");
            writer.RenderBeginTag(HtmlTextWriterTag.Select);
            ASPxComboBox.RenderOptions(this, writer);
            writer.RenderEndTag();
        }
    }

    // One check box or radio button per item, laid out by RepeatDirection (default Vertical).
    public abstract class ASPxCheckListBase : ASPxListEdit
    {
        public RepeatDirection RepeatDirection
        {
            get { object o = ViewState["RepeatDirection"]; return o == null ? RepeatDirection.Vertical : (RepeatDirection)o; }
            set { ViewState["RepeatDirection"] = value; }
        }

        protected abstract string InputType { get; }

        /// <summary>
        /// Each item is written as an input and a label, followed by a line break or a space.
        /// DevExpress's check box and radio button lists also have RepeatLayout and RepeatColumns,
        /// which this stub lacks.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            for (int i = 0; i < Items.Count; i++)
            {
                string id = InputID + i.ToString(CultureInfo.InvariantCulture);
                writer.AddAttribute(HtmlTextWriterAttribute.Type, InputType);
                writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
                writer.AddAttribute(HtmlTextWriterAttribute.Id, id);
                writer.AddAttribute(HtmlTextWriterAttribute.Value, Index(i));
                if (Items[i].Selected) writer.AddAttribute(HtmlTextWriterAttribute.Checked, "checked");
                if (!InputEnabled) writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled");
                writer.RenderBeginTag(HtmlTextWriterTag.Input);
                writer.RenderEndTag();
                writer.AddAttribute(HtmlTextWriterAttribute.For, id);
                writer.RenderBeginTag(HtmlTextWriterTag.Label);
                writer.WriteEncodedText(Items[i].Text);
                writer.RenderEndTag();
                if (RepeatDirection == RepeatDirection.Vertical) writer.WriteBreak(); else writer.Write(" ");
            }
        }
    }

    public class ASPxCheckBoxList : ASPxCheckListBase
    {
        internal override bool MultiSelect { get { return true; } }
        protected override string InputType { get { return "checkbox"; } }
        public IList<ListEditItem> SelectedItems { get { return Items.Where(i => i.Selected).ToList(); } }
    }

    public class ASPxRadioButtonList : ASPxCheckListBase
    {
        protected override string InputType { get { return "radio"; } }
    }
}
