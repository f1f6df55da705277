// Stand-in for DevExpress.Web ASPxTreeView, TreeViewNode and TreeViewNodeCollection: nested <ul> lists with postback links that expand and collapse nodes; nodes come from code or a hierarchical data source (e.g. XmlDataSource) and are kept in view state.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace DevExpress.Web
{
    public class TreeViewNode
    {
        private readonly TreeViewNodeCollection _nodes;

        public TreeViewNode() { _nodes = new TreeViewNodeCollection(); }

        public TreeViewNode(string text, string name, string imageUrl) : this()
        {
            Text = text;
            Name = name;
            ImageUrl = imageUrl;
        }

        public string Text { get; set; } = "";
        public string Name { get; set; } = "";
        public string ImageUrl { get; set; } = "";
        public string NavigateUrl { get; set; } = "";
        public string ToolTip { get; set; } = "";
        public bool Expanded { get; set; }

        public TreeViewNodeCollection Nodes { get { return _nodes; } }

        internal TreeViewNodeCollection Collection { get; set; }
    }

    // Adding a node that sits in another collection moves it; adding it again to the same
    // collection changes nothing.
    public class TreeViewNodeCollection : System.Collections.ObjectModel.Collection<TreeViewNode>
    {
        public TreeViewNode Add()
        {
            TreeViewNode node = new TreeViewNode();
            Add(node);
            return node;
        }

        // Searches these nodes and all their descendants.
        public TreeViewNode FindByName(string name)
        {
            foreach (TreeViewNode node in this)
            {
                if (node.Name == name) return node;
                TreeViewNode found = node.Nodes.FindByName(name);
                if (found != null) return found;
            }
            return null;
        }

        protected override void InsertItem(int index, TreeViewNode item)
        {
            if (item.Collection == this) return;
            if (item.Collection != null) item.Collection.Remove(item);
            base.InsertItem(Math.Min(index, Count), item);
            item.Collection = this;
        }

        protected override void RemoveItem(int index)
        {
            this[index].Collection = null;
            base.RemoveItem(index);
        }

        protected override void ClearItems()
        {
            foreach (TreeViewNode n in this) n.Collection = null;
            base.ClearItems();
        }
    }

    // Data binding reads each item's Text, Name, ImageUrl, NavigateUrl and ToolTip fields (for
    // XmlDataSource: attributes of those names); an item without Text shows its own text form.
    // Postback argument: t:<node path>, the path being child indexes joined by '_' (e.g. "0_2").
    public class ASPxTreeView : HierarchicalDataBoundControl, IPostBackEventHandler
    {
        private readonly TreeViewNodeCollection _nodes = new TreeViewNodeCollection();

        public TreeViewNodeCollection Nodes { get { return _nodes; } }

        protected override void PerformDataBinding()
        {
            base.PerformDataBinding();
            if (!IsBoundUsingDataSourceID && DataSource == null) return;
            HierarchicalDataSourceView view = GetData("");
            if (view == null) return;
            _nodes.Clear();
            AddNodes(_nodes, view.Select());
        }

        private static void AddNodes(TreeViewNodeCollection target, IHierarchicalEnumerable items)
        {
            if (items == null) return;
            foreach (object item in items)
            {
                IHierarchyData data = items.GetHierarchyData(item);
                // The field names are fixed here, whereas the DevExpress control lets the page
                // choose them through properties such as TextField, NameField, ImageUrlField and
                // NavigateUrlField, which this stub lacks.
                string text = Field(data, "Text");
                TreeViewNode node = new TreeViewNode(text.Length > 0 ? text : Convert.ToString(data, CultureInfo.CurrentCulture), Field(data, "Name"), Field(data, "ImageUrl"))
                {
                    NavigateUrl = Field(data, "NavigateUrl"),
                    ToolTip = Field(data, "ToolTip")
                };
                target.Add(node);
                if (data.HasChildren) AddNodes(node.Nodes, data.GetChildren());
            }
        }

        private static string Field(IHierarchyData data, string name)
        {
            PropertyDescriptor p = TypeDescriptor.GetProperties(data).Find(name, true);
            object v = p == null ? null : p.GetValue(data);
            return v == null ? "" : Convert.ToString(v, CultureInfo.CurrentCulture);
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            if (Page != null) Page.ClientScript.GetPostBackEventReference(this, "");
        }

        protected override HtmlTextWriterTag TagKey { get { return HtmlTextWriterTag.Div; } }

        protected override void RenderContents(HtmlTextWriter writer) { RenderNodes(writer, _nodes, ""); }

        private void RenderNodes(HtmlTextWriter writer, TreeViewNodeCollection nodes, string path)
        {
            if (nodes.Count == 0) return;
            writer.RenderBeginTag(HtmlTextWriterTag.Ul);
            for (int i = 0; i < nodes.Count; i++)
            {
                TreeViewNode node = nodes[i];
                string nodePath = path + (path.Length > 0 ? "_" : "") + i.ToString(CultureInfo.InvariantCulture);
                writer.RenderBeginTag(HtmlTextWriterTag.Li);
                if (node.Nodes.Count > 0)
                {
                    // Each expand or collapse click is a full postback that flips Expanded on the
                    // server, unlike the DevExpress ASPxTreeView, which expands and collapses
                    // nodes in the browser without a round trip.
                    writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(this, "t:" + nodePath));
                    writer.RenderBeginTag(HtmlTextWriterTag.A);
                    writer.Write(node.Expanded ? "[&minus;]" : "[+]");
                    writer.RenderEndTag();
                    writer.Write(" ");
                }
                if (node.ImageUrl.Length > 0)
                {
                    writer.AddAttribute(HtmlTextWriterAttribute.Src, ResolveClientUrl(node.ImageUrl));
                    writer.AddAttribute(HtmlTextWriterAttribute.Alt, "");
                    writer.RenderBeginTag(HtmlTextWriterTag.Img);
                    writer.RenderEndTag();
                }
                if (node.ToolTip.Length > 0) writer.AddAttribute(HtmlTextWriterAttribute.Title, node.ToolTip);
                if (node.NavigateUrl.Length > 0) writer.AddAttribute(HtmlTextWriterAttribute.Href, ResolveClientUrl(node.NavigateUrl));
                writer.RenderBeginTag(node.NavigateUrl.Length > 0 ? HtmlTextWriterTag.A : HtmlTextWriterTag.Span);
                writer.WriteEncodedText(node.Text);
                writer.RenderEndTag();
                if (node.Expanded) RenderNodes(writer, node.Nodes, nodePath);
                writer.RenderEndTag();
            }
            writer.RenderEndTag();
        }

        void IPostBackEventHandler.RaisePostBackEvent(string eventArgument)
        {
            if (eventArgument == null || !eventArgument.StartsWith("t:")) return;
            TreeViewNodeCollection nodes = _nodes;
            TreeViewNode node = null;
            foreach (string part in eventArgument.Substring(2).Split('_'))
            {
                int i;
                if (!int.TryParse(part, NumberStyles.Integer, CultureInfo.InvariantCulture, out i) || i < 0 || i >= nodes.Count) return;
                node = nodes[i];
                nodes = node.Nodes;
            }
            if (node != null) node.Expanded = !node.Expanded;
        }

        protected override object SaveViewState()
        {
            return new object[] { base.SaveViewState(), SaveNodes(_nodes) };
        }

        protected override void LoadViewState(object savedState)
        {
            object[] pair = savedState as object[];
            if (pair == null) { base.LoadViewState(savedState); return; }
            base.LoadViewState(pair[0]);
            _nodes.Clear();
            LoadNodes(_nodes, (object[])pair[1]);
        }

        private static object[] SaveNodes(TreeViewNodeCollection nodes)
        {
            return nodes.Select(n => (object)new object[] { n.Text, n.Name, n.ImageUrl, n.NavigateUrl, n.ToolTip, n.Expanded, SaveNodes(n.Nodes) }).ToArray();
        }

        private static void LoadNodes(TreeViewNodeCollection target, object[] saved)
        {
            foreach (object[] s in saved)
            {
                TreeViewNode node = new TreeViewNode((string)s[0], (string)s[1], (string)s[2])
                {
                    NavigateUrl = (string)s[3],
                    ToolTip = (string)s[4],
                    Expanded = (bool)s[5]
                };
                target.Add(node);
                LoadNodes(node.Nodes, (object[])s[6]);
            }
        }
    }
}
