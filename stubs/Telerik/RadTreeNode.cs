// Stand-in for Telerik.Web.UI RadTreeNode, RadTreeNodeCollection and TreeNodeExpandMode: a plain node tree.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Telerik.Web.UI
{
    // ClientSide: children are already there, expanding only shows them.
    // ServerSide / ServerSideCallBack: expanding posts back and raises RadTreeView.NodeExpand.
    public enum TreeNodeExpandMode
    {
        ClientSide = 0,
        ServerSide = 1,
        ServerSideCallBack = 2
    }

    public class RadTreeNode
    {
        private readonly RadTreeNodeCollection _nodes;
        internal RadTreeNodeCollection Owner;   // collection this node sits in, or null
        private bool _selected;

        public RadTreeNode() : this("", "") { }
        public RadTreeNode(string text) : this(text, "") { }
        public RadTreeNode(string text, string value)
        {
            Text = text;
            Value = value;
            ExpandMode = TreeNodeExpandMode.ClientSide;
            _nodes = new RadTreeNodeCollection(this);
        }

        public string Text { get; set; }
        public string Value { get; set; }
        public string Category { get; set; }
        public string ToolTip { get; set; }
        public string ImageUrl { get; set; }
        public string ExpandedImageUrl { get; set; }
        public string ContextMenuID { get; set; }
        public bool Expanded { get; set; }
        public bool Checked { get; set; }
        public TreeNodeExpandMode ExpandMode { get; set; }

        public RadTreeNodeCollection Nodes { get { return _nodes; } }

        public RadTreeNode ParentNode { get { return Owner == null ? null : Owner.OwnerNode; } }

        public RadTreeView TreeView
        {
            get
            {
                RadTreeNode n = this;
                while (n.ParentNode != null) n = n.ParentNode;
                return n.Owner == null ? null : n.Owner.OwnerTree;
            }
        }

        // Selecting a node that is in a tree unselects every other node of that tree (single selection).
        public bool Selected
        {
            get { return _selected; }
            set
            {
                if (value && !_selected)
                {
                    RadTreeView tree = TreeView;
                    if (tree != null) tree.UnselectAllNodes();
                }
                _selected = value;
            }
        }

        // Previous sibling, or null for the first node of its collection.
        public RadTreeNode Prev
        {
            get
            {
                if (Owner == null) return null;
                int i = Owner.IndexOf(this);
                return i > 0 ? Owner[i - 1] : null;
            }
        }

        // Texts of the ancestors and this node, joined by "/".
        public string FullPath
        {
            get { return ParentNode == null ? Text : ParentNode.FullPath + "/" + Text; }
        }

        public void Remove()
        {
            if (Owner != null) Owner.Remove(this);
        }

        public void ExpandParentNodes()
        {
            for (RadTreeNode p = ParentNode; p != null; p = p.ParentNode) p.Expanded = true;
        }

        // Position of the node from the root, e.g. "0_2_1" (used in postback arguments).
        internal string Path
        {
            get
            {
                string me = Owner == null ? "0" : Owner.IndexOf(this).ToString();
                return ParentNode == null ? me : ParentNode.Path + "_" + me;
            }
        }

        internal bool SelectedFlag { get { return _selected; } set { _selected = value; } }
    }

    public class RadTreeNodeCollection : IEnumerable<RadTreeNode>
    {
        private readonly List<RadTreeNode> _list = new List<RadTreeNode>();
        internal readonly RadTreeNode OwnerNode;
        internal readonly RadTreeView OwnerTree;

        internal RadTreeNodeCollection(RadTreeNode owner) { OwnerNode = owner; }
        internal RadTreeNodeCollection(RadTreeView owner) { OwnerTree = owner; }

        public int Count { get { return _list.Count; } }
        public RadTreeNode this[int index] { get { return _list[index]; } }

        // A node already in another collection is moved here.
        public void Add(RadTreeNode node)
        {
            if (node.Owner != null) node.Owner.Remove(node);
            _list.Add(node);
            node.Owner = this;
        }

        public void Remove(RadTreeNode node)
        {
            if (_list.Remove(node)) node.Owner = null;
        }

        public void Clear()
        {
            foreach (RadTreeNode n in _list) n.Owner = null;
            _list.Clear();
        }

        public int IndexOf(RadTreeNode node) { return _list.IndexOf(node); }

        // First node with this value among these nodes and all their descendants (depth first), or null.
        public RadTreeNode FindNodeByValue(string value)
        {
            foreach (RadTreeNode n in _list)
            {
                if (n.Value == value) return n;
                RadTreeNode found = n.Nodes.FindNodeByValue(value);
                if (found != null) return found;
            }
            return null;
        }

        public IEnumerator<RadTreeNode> GetEnumerator() { return _list.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return _list.GetEnumerator(); }
    }
}
