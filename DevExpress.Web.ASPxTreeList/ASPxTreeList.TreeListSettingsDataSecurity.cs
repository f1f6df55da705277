/*
 * Holds the tree list's data permission settings: whether rows may be inserted, edited or deleted,
 * and four three-state flags that govern what the client API may read and which client values are
 * loaded. Each property reads and writes a keyed value through the inherited property store with a
 * stated default, and a setter notifies the owner only when the value actually changes. Assign
 * copies all seven values from another instance of the same type. The explicit
 * IGridDataSecuritySettings members hand five of them to code that works against that grid
 * interface.
 */
using System.ComponentModel;
using System.Web.UI;
using System.Drawing.Design;
using DevExpress.Web.Localization;
using DevExpress.Web.ASPxTreeList.Localization;
using DevExpress.Utils;
using DevExpress.Web.Internal;
using DevExpress.Web;
using DevExpress.Data;


namespace DevExpress.Web.ASPxTreeList {
	public class TreeListSettingsDataSecurity : TreeListSettingsBase, IGridDataSecuritySettings {
		public TreeListSettingsDataSecurity(IPropertiesOwner treeList)
			: base(treeList) { }
		[
		DefaultValue(true), NotifyParentProperty(true),
		Description("Gets or sets a value that specifies whether row insertion is allowed within the ASPxTreeList.")
		]
		public bool AllowInsert {
			// Stored under the key "AllowInsert" with true as fallback, so an unset instance
			// permits insertion; DefaultValue(true) matches it, so designers do not persist the
			// default.
			get { return GetBoolProperty("AllowInsert", true); }
			set {
				// Returning early on an equal value keeps LayoutChanged from firing when nothing
				// changed, for example when Assign copies true onto true.
				if(AllowInsert == value) return;
				SetBoolProperty("AllowInsert", true, value);
				// The edit permissions report through LayoutChanged, whereas the client-API flags
				// below call Changed.
				LayoutChanged();
			}
		}
		[
		DefaultValue(true), NotifyParentProperty(true),
		Description("Gets or sets a value that specifies whether row editing is allowed within the ASPxTreeList."),
		]
		public bool AllowEdit {
			get { return GetBoolProperty("AllowEdit", true); }
			set {
				if(AllowEdit == value) return;
				SetBoolProperty("AllowEdit", true, value);
				LayoutChanged();
			}
		}
		[
		DefaultValue(true), NotifyParentProperty(true),
		Description("Gets or sets a value that specifies whether row deletion is allowed within the ASPxTreeList."),
		]
		public bool AllowDelete {
			get { return GetBoolProperty("AllowDelete", true); }
			set {
				if(AllowDelete == value) return;
				SetBoolProperty("AllowDelete", true, value);
				LayoutChanged();
			}
		}
		[
		DefaultValue(DefaultBoolean.Default), NotifyParentProperty(true),
		Description("")
		]
		public virtual DefaultBoolean AllowReadUnexposedColumnsFromClientApi {
			// DefaultBoolean has True, False and Default; Default is the stored fallback, so an
			// untouched setting stays distinguishable from an explicit False.
			get { return GetEnumProperty("AllowReadUnexposedColumnsFromClientApi", DefaultBoolean.Default); }
			set {
				if(AllowReadUnexposedColumnsFromClientApi == value) return;
				SetEnumProperty("AllowReadUnexposedColumnsFromClientApi", DefaultBoolean.Default, value);
				Changed();
			}
		}
		[
		DefaultValue(DefaultBoolean.Default), NotifyParentProperty(true),
		Description("")
		]
		public virtual DefaultBoolean AllowReadUnlistedFieldsFromClientApi {
			get { return GetEnumProperty("AllowReadUnlistedFieldsFromClientApi", DefaultBoolean.Default); }
			set {
				if(AllowReadUnlistedFieldsFromClientApi == value) return;
				SetEnumProperty("AllowReadUnlistedFieldsFromClientApi", DefaultBoolean.Default, value);
				Changed();
			}
		}
		[
		DefaultValue(DefaultBoolean.Default), NotifyParentProperty(true),
		Description("")
		]
		public virtual DefaultBoolean PreventLoadClientValuesForReadOnlyColumns {
			// The store key here is spelled PreventLoadClientValuesForReadOnlyColumn; getter and
			// setter must keep using the same key or the value would not round-trip.
			get { return GetEnumProperty("PreventLoadClientValuesForReadOnlyColumn", DefaultBoolean.Default); }
			set {
				if(PreventLoadClientValuesForReadOnlyColumns == value) return;
				SetEnumProperty("PreventLoadClientValuesForReadOnlyColumn", DefaultBoolean.Default, value);
				Changed();
			}
		}
		[
		DefaultValue(DefaultBoolean.Default), NotifyParentProperty(true),
		Description("")
		]
		public virtual DefaultBoolean PreventLoadClientValuesForInvisibleColumns {
			get { return GetEnumProperty("PreventLoadClientValuesForInvisibleColumns", DefaultBoolean.Default); }
			set {
				if(PreventLoadClientValuesForInvisibleColumns == value) return;
				SetEnumProperty("PreventLoadClientValuesForInvisibleColumns", DefaultBoolean.Default, value);
				Changed();
			}
		}
		public override void Assign(TreeListSettingsBase source) {
			// Base values are copied first; when source is a different TreeListSettingsBase
			// subclass, the type test fails and only the base part is taken.
			base.Assign(source);
			TreeListSettingsDataSecurity dataSecurity = source as TreeListSettingsDataSecurity;
			if(dataSecurity != null) {
				// Each line goes through the public setter, so every value that differs raises its
				// own notification; no update batching wraps these calls.
				AllowInsert = dataSecurity.AllowInsert;
				AllowEdit = dataSecurity.AllowEdit;
				AllowDelete = dataSecurity.AllowDelete;
				AllowReadUnexposedColumnsFromClientApi = dataSecurity.AllowReadUnexposedColumnsFromClientApi;
				AllowReadUnlistedFieldsFromClientApi = dataSecurity.AllowReadUnlistedFieldsFromClientApi;
				PreventLoadClientValuesForReadOnlyColumns = dataSecurity.PreventLoadClientValuesForReadOnlyColumns;
				PreventLoadClientValuesForInvisibleColumns = dataSecurity.PreventLoadClientValuesForInvisibleColumns;
			}
		}
		#region IGridDataSecuritySettings
		/// <summary>
		/// The explicit members forward to the public properties, so the interface view always
		/// matches the stored values.
		/// </summary>
		bool IGridDataSecuritySettings.AllowInsert {
			get { return AllowInsert; }
		}
		bool IGridDataSecuritySettings.AllowEdit {
			get { return AllowEdit; }
		}
		bool IGridDataSecuritySettings.AllowDelete {
			get { return AllowDelete; }
		}
		DefaultBoolean IGridDataSecuritySettings.AllowReadUnexposedColumnsFromClientApi {
			get { return AllowReadUnexposedColumnsFromClientApi; }
		}
		DefaultBoolean IGridDataSecuritySettings.AllowReadUnlistedFieldsFromClientApi {
			get { return AllowReadUnlistedFieldsFromClientApi; }
		}
		#endregion
	}
}
