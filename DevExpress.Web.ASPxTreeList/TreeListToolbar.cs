/*
 * Tree list versions of the shared grid toolbar types: toolbar collection, toolbar, item
 * collection and item. Each re-declares its indexer, FindBy methods or Items with "new" to return
 * tree list types by casting the base result. The factory overrides (GetKnownType, GetKnownTypes,
 * CreateRootItem, CreateItemsCollection) make the base create tree list instances, which keeps
 * those casts valid. Items map Command onto the base's untyped CommandInternal and find their
 * owning tree list through the base Grid.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Web.UI;
using DevExpress.Utils;
using DevExpress.Utils.Localization;
using DevExpress.Web.Internal;
namespace DevExpress.Web.ASPxTreeList {
	public class TreeListToolbarCollection : GridToolbarCollection {
		public TreeListToolbarCollection(ASPxTreeList treeList)
			: base(treeList) {
		}
		/// <summary>
		/// The cast throws InvalidCastException if the stored element is not a TreeListToolbar.
		/// GetKnownType below limits what the collection creates.
		/// </summary>
		public new TreeListToolbar this[int index] { get { return (TreeListToolbar)GetItem(index); } }
		public new TreeListToolbar FindByName(string name) {
			return (TreeListToolbar)base.FindByName(name);
		}
		protected override Type GetKnownType() {
			return typeof(TreeListToolbar);
		}
	}
	public class TreeListToolbar : GridToolbar {
		[Description("Gets the collection of items within the toolbar and provides indexed access to them."),
		PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		MergableProperty(false), NotifyParentProperty(true), AutoFormatDisable]
		public new TreeListToolbarItemCollection Items { get { return (TreeListToolbarItemCollection)base.Items; } }
		protected override GridToolbarItem CreateRootItem() {
			return new TreeListToolbarItem(this);
		}
	}
	public class TreeListToolbarItemCollection : GridToolbarItemCollection {
		public TreeListToolbarItemCollection() {
		}
		public TreeListToolbarItemCollection(GridToolbarItem menuItem) : base(menuItem) {
		}
		public new TreeListToolbarItem this[int index] { get { return (TreeListToolbarItem)GetItem(index); } }
		public new TreeListToolbarItem FindByName(string name) {
			return (TreeListToolbarItem)base.FindByName(name);
		}
		public new TreeListToolbarItem FindByText(string text) {
			return (TreeListToolbarItem)base.FindByText(text);
		}
		protected override Type[] GetKnownTypes() {
			return new Type[] { typeof(TreeListToolbarItem) };
		}
	}
	public class TreeListToolbarItem : GridToolbarItem {
		public TreeListToolbarItem() {
		}
		protected internal TreeListToolbarItem(TreeListToolbar owner) : base(owner) {
		}
		[Description("Gets or sets the name of a command executed when clicking a toolbar item."), DefaultValue(TreeListToolbarCommand.Custom), NotifyParentProperty(true)]
		public TreeListToolbarCommand Command {
			// Casts the untyped base value. DefaultCommand below returns Custom, matching the
			// DefaultValue attribute, so an unchanged command is not serialized by the designer.
			get { return (TreeListToolbarCommand)CommandInternal; }
			set { CommandInternal = value; }
		}
		[Description("Gets a collection that contains the toolbar items of the current toolbar item."),
		PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		MergableProperty(false), NotifyParentProperty(true), AutoFormatDisable]
		public new TreeListToolbarItemCollection Items {
			get { return (TreeListToolbarItemCollection)base.Items; }
		}
		/// <summary>
		/// Null when the item has no owning grid or the grid is not an ASPxTreeList, and
		/// ToolbarHelper is then null as well.
		/// </summary>
		protected internal new ASPxTreeList Grid { get { return base.Grid as ASPxTreeList; } }
		protected override object DefaultCommand { get { return TreeListToolbarCommand.Custom; } }
		protected override GridToolbarHelperBase ToolbarHelper { get { return Grid == null ? null : Grid.ToolbarHelper; } }
		protected override MenuItemCollection CreateItemsCollection() {
			return new TreeListToolbarItemCollection(this);
		}
		/// <summary>
		/// Mirrors only left alignment, and only when RightToLeft is explicitly True: Left becomes
		/// Right. With RightToLeft Default, or with any other alignment, the base result is
		/// returned.
		/// </summary>
		protected internal override MenuItemAlignment? GetAlignment() {
			if(Grid != null && Grid.RightToLeft == DefaultBoolean.True && base.Alignment == MenuItemAlignment.Left)
				return MenuItemAlignment.Right;
			return base.GetAlignment();
		}
	}
}
