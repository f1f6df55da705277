// Stand-in for SCS.Web.UI.WebControls.PickList: one <select multiple>; the selected options are the picked items.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace SCS.Web.UI.WebControls
{
    // Items (text, value, picked) are kept in control state; the posted values of the list
    // (field name = UniqueID) are the picked ones.
    public class PickList : WebControl, IPostBackDataHandler
    {
        private readonly ListItemCollection _items = new ListItemCollection();

        public PickList() : base(HtmlTextWriterTag.Select) { }

        public object DataSource { get; set; }
        public string DataTextField { get; set; }
        public string DataValueField { get; set; }

        // Replaces the items with one per row of DataSource (an IEnumerable or IListSource); no source keeps them.
        public override void DataBind()
        {
            base.OnDataBinding(EventArgs.Empty);
            object source = DataSource;
            IListSource listSource = source as IListSource;
            if (listSource != null) source = listSource.GetList();
            IEnumerable rows = source as IEnumerable;
            if (rows == null) return;
            _items.Clear();
            foreach (object row in rows)
            {
                string text = string.IsNullOrEmpty(DataTextField) ? Convert.ToString(row) : Convert.ToString(DataBinder.GetPropertyValue(row, DataTextField));
                string value = string.IsNullOrEmpty(DataValueField) ? text : Convert.ToString(DataBinder.GetPropertyValue(row, DataValueField));
                _items.Add(new ListItem(text, value));
            }
        }

        public ListItemCollection GetSelectedItems()
        {
            ListItemCollection picked = new ListItemCollection();
            foreach (ListItem item in _items) if (item.Selected) picked.Add(item);
            return picked;
        }

        // Picks exactly the items whose value equals one of these (compared as strings).
        public void SetSelectedValues(object[] values)
        {
            List<string> wanted = new List<string>();
            if (values != null) foreach (object v in values) wanted.Add(Convert.ToString(v));
            foreach (ListItem item in _items) item.Selected = wanted.Contains(item.Value);
        }

        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            Page.RegisterRequiresControlState(this);
        }

        protected override object SaveControlState()
        {
            ArrayList list = new ArrayList();
            foreach (ListItem item in _items) list.Add(new Triplet(item.Text, item.Value, item.Selected));
            return new Pair(base.SaveControlState(), list);
        }

        protected override void LoadControlState(object savedState)
        {
            Pair p = savedState as Pair;
            if (p == null) return;
            base.LoadControlState(p.First);
            _items.Clear();
            foreach (Triplet t in (ArrayList)p.Second)
            {
                ListItem item = new ListItem((string)t.First, (string)t.Second);
                item.Selected = (bool)t.Third;
                _items.Add(item);
            }
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            // also called back when nothing is picked (an empty list posts no field)
            if (IsEnabled) Page.RegisterRequiresPostBack(this);
        }

        bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            if (!IsEnabled) return false;
            string[] posted = postCollection.GetValues(UniqueID) ?? new string[0];
            foreach (ListItem item in _items) item.Selected = Array.IndexOf(posted, item.Value) >= 0;
            return false;
        }

        void IPostBackDataHandler.RaisePostDataChangedEvent() { }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            writer.AddAttribute("multiple", "multiple");
            writer.AddAttribute(HtmlTextWriterAttribute.Size, Math.Max(4, Math.Min(_items.Count, 12)).ToString());
            base.AddAttributesToRender(writer);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            foreach (ListItem item in _items)
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Value, item.Value);
                if (item.Selected) writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected");
                writer.RenderBeginTag(HtmlTextWriterTag.Option);
                writer.WriteEncodedText(item.Text);
                writer.RenderEndTag();
            }
        }
    }
}
