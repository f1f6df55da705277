// Stand-in for Telerik.Web.UI RadTreeView: nested <ul><li> lists with postback links, nodes kept in control state.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    // Postback arguments (node = index path from the root, e.g. "0_2_1"):
    //   click:<node>     selects the node, raises NodeClick
    //   expand:<node>    expands; raises NodeExpand when the node's ExpandMode is not ClientSide
    //   collapse:<node>  collapses
    //   check:<node>     raises NodeCheck (the check boxes themselves are read as post data, field <UniqueID>$chk)
    //   menu:<node>:<menu ID>:<item index>  raises ContextMenuItemClick
    [ParseChildren(true)]
    [PersistChildren(false)]
    public class RadTreeView : WebControl, IPostBackEventHandler, IPostBackDataHandler
    {
        private readonly RadTreeNodeCollection _nodes;
        private readonly List<RadTreeViewContextMenu> _contextMenus = new List<RadTreeViewContextMenu>();

        public RadTreeView() : base(HtmlTextWriterTag.Div)
        {
            _nodes = new RadTreeNodeCollection(this);
        }

        public RadTreeNodeCollection Nodes { get { return _nodes; } }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<RadTreeViewContextMenu> ContextMenus { get { return _contextMenus; } }

        public bool CheckBoxes
        {
            get { object o = ViewState["CheckBoxes"]; return o != null && (bool)o; }
            set { ViewState["CheckBoxes"] = value; }
        }

        public event EventHandler<RadTreeNodeEventArgs> NodeClick;
        public event EventHandler<RadTreeNodeEventArgs> NodeExpand;
        public event EventHandler<RadTreeNodeEventArgs> NodeCheck;
        public event EventHandler<RadTreeViewContextMenuEventArgs> ContextMenuItemClick;

        public RadTreeNode FindNodeByValue(string value) { return _nodes.FindNodeByValue(value); }

        public RadTreeNode SelectedNode
        {
            get
            {
                foreach (RadTreeNode n in AllNodes()) if (n.Selected) return n;
                return null;
            }
        }

        // A snapshot list, so callers may change Checked while walking it.
        public IList<RadTreeNode> CheckedNodes
        {
            get
            {
                List<RadTreeNode> list = new List<RadTreeNode>();
                foreach (RadTreeNode n in AllNodes()) if (n.Checked) list.Add(n);
                return list;
            }
        }

        public void UnselectAllNodes()
        {
            foreach (RadTreeNode n in AllNodes()) n.SelectedFlag = false;
        }

        private List<RadTreeNode> AllNodes()
        {
            List<RadTreeNode> list = new List<RadTreeNode>();
            AddAll(_nodes, list, false);
            return list;
        }

        // Depth first; with visibleOnly, children of collapsed nodes are skipped (what Render shows).
        private static void AddAll(RadTreeNodeCollection nodes, List<RadTreeNode> list, bool visibleOnly)
        {
            foreach (RadTreeNode n in nodes)
            {
                list.Add(n);
                if (!visibleOnly || n.Expanded) AddAll(n.Nodes, list, visibleOnly);
            }
        }

        private RadTreeNode FindByPath(string path)
        {
            RadTreeNodeCollection nodes = _nodes;
            RadTreeNode node = null;
            foreach (string part in path.Split('_'))
            {
                int i;
                if (!int.TryParse(part, out i) || i < 0 || i >= nodes.Count) return null;
                node = nodes[i];
                nodes = node.Nodes;
            }
            return node;
        }

        private RadTreeViewContextMenu FindMenu(string id)
        {
            if (string.IsNullOrEmpty(id)) return null;
            foreach (RadTreeViewContextMenu m in _contextMenus) if (m.ID == id) return m;
            return null;
        }

        // ---- state: the whole node tree travels in control state ----

        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            Page.RegisterRequiresControlState(this);
        }

        protected override object SaveControlState()
        {
            return new Pair(base.SaveControlState(), SaveNodes(_nodes));
        }

        protected override void LoadControlState(object savedState)
        {
            Pair p = savedState as Pair;
            if (p == null) return;
            base.LoadControlState(p.First);
            _nodes.Clear();
            LoadNodes(_nodes, (ArrayList)p.Second);
        }

        private static ArrayList SaveNodes(RadTreeNodeCollection nodes)
        {
            ArrayList list = new ArrayList();
            foreach (RadTreeNode n in nodes)
            {
                int flags = (n.Expanded ? 1 : 0) | (n.Checked ? 2 : 0) | (n.Selected ? 4 : 0);
                list.Add(new ArrayList { n.Text, n.Value, n.Category, n.ToolTip, n.ImageUrl, n.ExpandedImageUrl,
                                         n.ContextMenuID, flags, (int)n.ExpandMode, SaveNodes(n.Nodes) });
            }
            return list;
        }

        private static void LoadNodes(RadTreeNodeCollection nodes, ArrayList list)
        {
            foreach (ArrayList a in list)
            {
                RadTreeNode n = new RadTreeNode((string)a[0], (string)a[1]);
                n.Category = (string)a[2];
                n.ToolTip = (string)a[3];
                n.ImageUrl = (string)a[4];
                n.ExpandedImageUrl = (string)a[5];
                n.ContextMenuID = (string)a[6];
                int flags = (int)a[7];
                n.Expanded = (flags & 1) != 0;
                n.Checked = (flags & 2) != 0;
                n.SelectedFlag = (flags & 4) != 0;
                n.ExpandMode = (TreeNodeExpandMode)(int)a[8];
                nodes.Add(n);
                LoadNodes(n.Nodes, (ArrayList)a[9]);
            }
        }

        // ---- postback ----

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            if (CheckBoxes && IsEnabled) Page.RegisterRequiresPostBack(this);
        }

        // The check boxes of the nodes that were shown: a posted path means checked, a missing one unchecked.
        bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            if (!CheckBoxes || !IsEnabled) return false;
            string[] posted = postCollection.GetValues(UniqueID + "$chk") ?? new string[0];
            List<RadTreeNode> shown = new List<RadTreeNode>();
            AddAll(_nodes, shown, true);
            foreach (RadTreeNode n in shown) n.Checked = Array.IndexOf(posted, n.Path) >= 0;
            return false;
        }

        void IPostBackDataHandler.RaisePostDataChangedEvent() { }

        void IPostBackEventHandler.RaisePostBackEvent(string eventArgument)
        {
            string[] parts = (eventArgument ?? "").Split(new[] { ':' }, 4);
            if (parts.Length < 2) return;
            RadTreeNode node = FindByPath(parts[1]);
            if (node == null) return;
            switch (parts[0])
            {
                case "click":
                    UnselectAllNodes();
                    node.SelectedFlag = true;
                    if (NodeClick != null) NodeClick(this, new RadTreeNodeEventArgs(node));
                    break;
                case "expand":
                    node.Expanded = true;
                    if (node.ExpandMode != TreeNodeExpandMode.ClientSide && NodeExpand != null)
                        NodeExpand(this, new RadTreeNodeEventArgs(node));
                    break;
                case "collapse":
                    node.Expanded = false;
                    break;
                case "check":
                    if (NodeCheck != null) NodeCheck(this, new RadTreeNodeEventArgs(node));
                    break;
                case "menu":
                    if (parts.Length < 4) return;
                    RadTreeViewContextMenu menu = FindMenu(parts[2]);
                    int index;
                    if (menu == null || !int.TryParse(parts[3], out index) || index < 0 || index >= menu.Items.Count) return;
                    if (ContextMenuItemClick != null)
                        ContextMenuItemClick(this, new RadTreeViewContextMenuEventArgs(node, menu.Items[index]));
                    break;
            }
        }

        // ---- rendering ----

        protected override void RenderContents(HtmlTextWriter writer)
        {
            // Only plain nested ul and li markup with postback links is written, and no
            // client-side object or script is registered. Telerik's RadTreeView also renders its
            // own client-side control and scripts.
            RenderList(writer, _nodes);
        }

        private void RenderList(HtmlTextWriter w, RadTreeNodeCollection nodes)
        {
            if (nodes.Count == 0) return;
            w.RenderBeginTag(HtmlTextWriterTag.Ul);
            foreach (RadTreeNode n in nodes) RenderNode(w, n);
            w.RenderEndTag();
        }

        private void RenderNode(HtmlTextWriter w, RadTreeNode n)
        {
            bool enabled = IsEnabled;
            string path = n.Path;
            w.RenderBeginTag(HtmlTextWriterTag.Li);

            // expander: [+] for a collapsed node with children or children still to load, [-] for an open one
            string toggle = null;
            // Expanding or collapsing here always posts back, even for a ClientSide node, because
            // the [+] and [-] are postback links and no script is emitted. Telerik expands and
            // collapses ClientSide nodes in the browser without a postback. A collapsed ClientSide
            // node with no children gets no toggle at all.
            if (!n.Expanded && (n.Nodes.Count > 0 || n.ExpandMode != TreeNodeExpandMode.ClientSide)) toggle = "expand";
            else if (n.Expanded && n.Nodes.Count > 0) toggle = "collapse";
            if (toggle != null)
                RenderLink(w, toggle == "expand" ? "[+]" : "[-]", toggle + ":" + path, "rtToggle", null, enabled);

            if (CheckBoxes)
            {
                w.AddAttribute(HtmlTextWriterAttribute.Type, "checkbox");
                w.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID + "$chk");
                w.AddAttribute(HtmlTextWriterAttribute.Value, path);
                if (n.Checked) w.AddAttribute(HtmlTextWriterAttribute.Checked, "checked");
                if (!enabled) w.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled");
                else if (NodeCheck != null)
                    w.AddAttribute(HtmlTextWriterAttribute.Onclick, Page.ClientScript.GetPostBackEventReference(this, "check:" + path));
                w.RenderBeginTag(HtmlTextWriterTag.Input);
                w.RenderEndTag();
            }

            string image = n.Expanded && !string.IsNullOrEmpty(n.ExpandedImageUrl) ? n.ExpandedImageUrl : n.ImageUrl;
            if (!string.IsNullOrEmpty(image))
            {
                w.AddAttribute(HtmlTextWriterAttribute.Src, ResolveClientUrl(image));
                w.AddAttribute(HtmlTextWriterAttribute.Alt, "");
                w.RenderBeginTag(HtmlTextWriterTag.Img);
                w.RenderEndTag();
            }

            RenderLink(w, n.Text, "click:" + path, n.Selected ? "rtIn rtSelected" : "rtIn", n.ToolTip, enabled);

            RadTreeViewContextMenu menu = FindMenu(n.ContextMenuID);
            // This stub writes the menu's items as visible postback links beside every node that
            // names a menu, whenever the tree is enabled. In Telerik, a RadTreeViewContextMenu is
            // a popup that appears when the user right-clicks a node.
            if (menu != null && enabled && menu.Items.Count > 0)
            {
                w.AddAttribute(HtmlTextWriterAttribute.Class, "rtMenu");
                w.RenderBeginTag(HtmlTextWriterTag.Span);
                for (int i = 0; i < menu.Items.Count; i++)
                {
                    w.Write(" ");
                    RenderLink(w, menu.Items[i].Text, "menu:" + path + ":" + menu.ID + ":" + i, "rtMenuItem", null, true);
                }
                w.RenderEndTag();
            }

            if (n.Expanded) RenderList(w, n.Nodes);
            w.RenderEndTag();
        }

        private void RenderLink(HtmlTextWriter w, string text, string argument, string cssClass, string title, bool enabled)
        {
            w.AddAttribute(HtmlTextWriterAttribute.Class, cssClass);
            if (!string.IsNullOrEmpty(title)) w.AddAttribute(HtmlTextWriterAttribute.Title, title);
            if (enabled)
            {
                w.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(this, argument));
                w.RenderBeginTag(HtmlTextWriterTag.A);
            }
            else
            {
                w.RenderBeginTag(HtmlTextWriterTag.Span);
            }
            w.WriteEncodedText(text ?? "");
            w.RenderEndTag();
        }
    }
}
