// Stand-in for Telerik.Web.UI RadTreeViewContextMenu, RadMenuItem and the tree's event argument classes.
using System;
using System.Collections.Generic;
using System.Web.UI;

namespace Telerik.Web.UI
{
    // A named menu declared inside <ContextMenus> of a RadTreeView. Nodes name it by ContextMenuID;
    // the tree renders its items as postback links next to such nodes.
    [ParseChildren(true)]
    public class RadTreeViewContextMenu : Control
    {
        private readonly List<RadMenuItem> _items = new List<RadMenuItem>();

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<RadMenuItem> Items { get { return _items; } }
    }

    public class RadMenuItem
    {
        public RadMenuItem() { }
        public RadMenuItem(string text) { Text = text; }

        public string Text { get; set; }
        public string Value { get; set; }
    }

    public class RadTreeNodeEventArgs : EventArgs
    {
        public RadTreeNodeEventArgs(RadTreeNode node) { Node = node; }
        public RadTreeNode Node { get; private set; }
    }

    public class RadTreeViewContextMenuEventArgs : EventArgs
    {
        public RadTreeViewContextMenuEventArgs(RadTreeNode node, RadMenuItem menuItem)
        {
            Node = node;
            MenuItem = menuItem;
        }
        public RadTreeNode Node { get; private set; }
        public RadMenuItem MenuItem { get; private set; }
    }
}
