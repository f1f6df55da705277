/*
 * Builds the server-side settings tree for the spreadsheet control: a root settings object owns
 * one behavior group, and that group owns worksheet, row and column option groups. Each capability
 * is a DocumentCapability value kept in the group's own SpreadsheetOptionsStateManager under a
 * string key, with Default as the fallback. Each capability also has a read-only ...Allowed flag
 * derived through IsAllowed and a ShouldSerialize... check against Default. Assign copies values
 * from the root down into the existing child objects, while ShouldSerialize combines results from
 * the children upward. The root's GetStateManagedObjects adds the four external state managers to
 * the base list.
 */
#pragma warning disable 1591

namespace DevExpress.Web.ASPxSpreadsheet {
	using System.Web.UI;
	using System.ComponentModel;
	using DevExpress.Web;
	using DevExpress.Web.Internal;
	using DevExpress.XtraSpreadsheet;
	using DevExpress.Web.ASPxSpreadsheet.Internal;

	/// <summary>
	/// Common base for every settings group; it exposes the owner as the spreadsheet control and
	/// lets nested PropertiesBase objects report changes through this object.
	/// </summary>
	public class ASPxSpreadsheetSettingsBase : PropertiesBase, IPropertiesOwner {
		public ASPxSpreadsheetSettingsBase(IPropertiesOwner owner)
			: base(owner) {
		}
		protected ASPxSpreadsheet Spreadsheet {
			// A plain cast, so an owner that is some other IPropertiesOwner throws
			// InvalidCastException here, while a null owner yields null.
			get { return (ASPxSpreadsheet)Owner; }
		}
		/// <summary>
		/// Any PropertiesBase that names this object as its owner lands here, and the change is
		/// raised as this object's own change whichever child sent it.
		/// </summary>
		void IPropertiesOwner.Changed(PropertiesBase properties) {
			Changed();
		}
	}

	public class ASPxSpreadsheetSettings : ASPxSpreadsheetSettingsBase {
		/// <summary>
		/// Created once in the constructor and never replaced, since Behavior has no setter; Assign
		/// copies values into this instance instead.
		/// </summary>
		private ASPxSpreadsheetBehaviorSettings behavior;
		public ASPxSpreadsheetSettings(IPropertiesOwner owner)
			: base(owner) {
			// The behavior group gets the same owner as this object, not this object itself, so
			// its change notifications go straight to that owner.
			this.behavior = this.CreateBehaviorSettings(owner);
		}
		[
		DescriptionAttribute("Provides access to an object that enables you to apply restrictions on different editor operations."),
		NotifyParentProperty(true), AutoFormatDisable,
		PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Category("Behavior")
		]
		public ASPxSpreadsheetBehaviorSettings Behavior {
			get { return behavior; }
		}
		/// <summary>
		/// Virtual and called from the constructor, so an override runs before a derived class's
		/// constructor body and must not rely on fields set there.
		/// </summary>
		protected virtual ASPxSpreadsheetBehaviorSettings CreateBehaviorSettings(IPropertiesOwner owner) {
			return new ASPxSpreadsheetBehaviorSettings(owner);
		}
		public override void Assign(PropertiesBase source) {
			base.Assign(source);
			// For any other source type, the cast gives null and only the base state is copied.
			ASPxSpreadsheetSettings src = source as ASPxSpreadsheetSettings;
			if(src != null) {
				this.Behavior.Assign(src.Behavior);
			}
		}
		/// <summary>
		/// Returns the base managers plus the behavior group's manager and the managers of its
		/// worksheet, row and column groups; any group left out here would be missing from the
		/// merged list.
		/// </summary>
		protected override IStateManager[] GetStateManagedObjects() {
			return ViewStateUtils.GetMergedStateManagedObjects(base.GetStateManagedObjects(), new IStateManager[] {
				((ISettingsWithExternalStateManager)this.Behavior).StateManager,
				((ISettingsWithExternalStateManager)this.Behavior.Worksheet).StateManager,
				((ISettingsWithExternalStateManager)this.Behavior.Row).StateManager,
				((ISettingsWithExternalStateManager)this.Behavior.Column).StateManager });
		}
	}
	/// <summary>
	/// Base for behavior groups; it supplies a ShouldSerialize that reports nothing and the rule
	/// that turns a capability into a bool.
	/// </summary>
	public class ASPxSpreadsheetBehaviorOptionsBase : ASPxSpreadsheetSettingsBase {
		public ASPxSpreadsheetBehaviorOptionsBase(IPropertiesOwner owner)
			: base(owner) {
		}
		/// <summary>
		/// Groups that do not override this report nothing to persist; the overrides below combine
		/// their own properties and their children.
		/// </summary>
		protected internal virtual bool ShouldSerialize() {
			return false;
		}
		/// <summary>
		/// Both Default and Enabled count as allowed and every other value gives false, so a
		/// capability stays on unless it is set explicitly to something else.
		/// </summary>
		protected internal bool IsAllowed(DocumentCapability option) {
			return option == DocumentCapability.Default || option == DocumentCapability.Enabled;
		}
	}

	/// <summary>
	/// Document-level capabilities plus the three nested groups; each capability is stored only in
	/// this instance's state manager.
	/// </summary>
	public class ASPxSpreadsheetBehaviorSettings : ASPxSpreadsheetBehaviorOptionsBase, ISettingsWithExternalStateManager {
		SpreadsheetOptionsStateManager ISettingsWithExternalStateManager.StateManager { get { return this.stateManager; } }
		/// <summary>
		/// The field initializer runs before the base constructor, so the manager already exists
		/// when the constructor creates the child groups.
		/// </summary>
		SpreadsheetOptionsStateManager stateManager = new SpreadsheetOptionsStateManager();
		public ASPxSpreadsheetBehaviorSettings(IPropertiesOwner owner) : base(owner) {
			// The children are built in this order through virtual factories, each with the owner
			// passed in rather than this object.
			this.Worksheet = this.CreateWorksheetBehaviorSettings(owner);
			this.Row = this.CreateRowBehaviorSettings(owner);
			this.Column = this.CreateColumnBehaviorSettings(owner);
		}
		[
		DescriptionAttribute("Provides access to the spreadsheet worksheets’ behavior options."),
		NotifyParentProperty(true), AutoFormatDisable,
		PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)
		]
		public ASPxSpreadsheetWorksheetBehaviorOptions Worksheet { get; private set; }
		[
		DescriptionAttribute("Provides access to the spreadsheet rows’ behavior options."),
		NotifyParentProperty(true), AutoFormatDisable,
		PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)
		]
		public ASPxSpreadsheetRowBehaviorOptions Row { get; private set; }
		[
		DescriptionAttribute("Provides access to spreadsheet columns’ behavior options."),
		NotifyParentProperty(true), AutoFormatDisable,
		PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)
		]
		public ASPxSpreadsheetColumnBehaviorOptions Column { get; private set; }
		/// <summary>
		/// The same owner flows through here into every child group, so child changes skip this
		/// object's Changed forwarding.
		/// </summary>
		protected virtual ASPxSpreadsheetWorksheetBehaviorOptions CreateWorksheetBehaviorSettings(IPropertiesOwner owner) {
			return new ASPxSpreadsheetWorksheetBehaviorOptions(owner);
		}
		protected virtual ASPxSpreadsheetRowBehaviorOptions CreateRowBehaviorSettings(IPropertiesOwner owner) {
			return new ASPxSpreadsheetRowBehaviorOptions(owner);
		}
		protected virtual ASPxSpreadsheetColumnBehaviorOptions CreateColumnBehaviorSettings(IPropertiesOwner owner) {
			return new ASPxSpreadsheetColumnBehaviorOptions(owner);
		}
		[
		DescriptionAttribute("Gets or sets whether the Create New Document operation is permitted."),
		DefaultValue(DocumentCapability.Default), NotifyParentProperty(true)
		]
		public DocumentCapability CreateNew {
			// The key string must be the same in the getter and the setter, or the value is
			// written under one key and read from another; a key that was never set reads as
			// Default.
			get { return this.stateManager.GetPropertyValue("CreateNew", DocumentCapability.Default); }
			set { this.stateManager.SetPropertyValue("CreateNew", DocumentCapability.Default, value); }
		}
		/// <summary>
		/// Derived on every read from the stored value; it has no storage of its own and is hidden
		/// from the designer and from serialization.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool CreateNewAllowed { get { return IsAllowed(CreateNew); } }
		/// <summary>
		/// Example: CreateNew set to Enabled gives CreateNewAllowed true, just as Default does, yet
		/// this check still returns true because the value differs from Default.
		/// </summary>
		protected bool ShouldSerializeCreateNew() {
			return this.CreateNew != DocumentCapability.Default;
		}
		[
		DescriptionAttribute("Gets or sets whether an Open Document operation is permitted."),
		DefaultValue(DocumentCapability.Default), NotifyParentProperty(true)
		]
		public DocumentCapability Open {
			get { return this.stateManager.GetPropertyValue("Open", DocumentCapability.Default); }
			set { this.stateManager.SetPropertyValue("Open", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool OpenAllowed { get { return IsAllowed(Open); } }
		protected bool ShouldSerializeOpen() {
			return this.Open != DocumentCapability.Default;
		}
		[
		DescriptionAttribute("Gets or sets whether the Save Document operation is permitted."),
		DefaultValue(DocumentCapability.Default), NotifyParentProperty(true)
		]
		public DocumentCapability Save {
			get { return this.stateManager.GetPropertyValue("Save", DocumentCapability.Default); }
			set { this.stateManager.SetPropertyValue("Save", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool SaveAllowed { get { return IsAllowed(Save); } }
		protected bool ShouldSerializeSave() {
			return this.Save != DocumentCapability.Default;
		}
		[
		DescriptionAttribute("Gets or sets whether the Save Document As operation is permitted."),
		DefaultValue(DocumentCapability.Default), NotifyParentProperty(true)
		]
		public DocumentCapability SaveAs {
			// SaveAs is stored under its own key, separate from Save, so allowing one does not
			// affect the other.
			get { return this.stateManager.GetPropertyValue("SaveAs", DocumentCapability.Default); }
			set { this.stateManager.SetPropertyValue("SaveAs", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool SaveAsAllowed { get { return IsAllowed(SaveAs); } }
		protected bool ShouldSerializeSaveAs() {
			return this.SaveAs != DocumentCapability.Default;
		}
		[
		DescriptionAttribute("Gets or sets whether printing operations are permitted."),
		DefaultValue(DocumentCapability.Default), NotifyParentProperty(true)
		]
		public DocumentCapability Print {
			get { return this.stateManager.GetPropertyValue("Print", DocumentCapability.Default); }
			set { this.stateManager.SetPropertyValue("Print", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool PrintAllowed { get { return IsAllowed(Print); } }
		protected bool ShouldSerializePrint() {
			return this.Print != DocumentCapability.Default;
		}
		[
		DescriptionAttribute("Gets or sets whether the Copy operation is permitted."),
		DefaultValue(DocumentCapability.Default), NotifyParentProperty(true)
		]
		public DocumentCapability Copy {
			get { return this.stateManager.GetPropertyValue("Copy", DocumentCapability.Default); }
			set { this.stateManager.SetPropertyValue("Copy", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool CopyAllowed { get { return IsAllowed(Copy); } }
		protected bool ShouldSerializeCopy() {
			return this.Copy != DocumentCapability.Default;
		}
		[
		DescriptionAttribute("Gets or sets whether the Paste operation is permitted."),
		DefaultValue(DocumentCapability.Default), NotifyParentProperty(true)
		]
		public DocumentCapability Paste {
			get { return this.stateManager.GetPropertyValue("Paste", DocumentCapability.Default); }
			set { this.stateManager.SetPropertyValue("Paste", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool PasteAllowed { get { return IsAllowed(Paste); } }
		protected bool ShouldSerializePaste() {
			return this.Paste != DocumentCapability.Default;
		}
		[
		DescriptionAttribute("Gets or sets whether the Cut operation is permitted."),
		DefaultValue(DocumentCapability.Default), NotifyParentProperty(true)
		]
		public DocumentCapability Cut {
			get { return this.stateManager.GetPropertyValue("Cut", DocumentCapability.Default); }
			set { this.stateManager.SetPropertyValue("Cut", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool CutAllowed { get { return IsAllowed(Cut); } }
		protected bool ShouldSerializeCut() {
			return this.Cut != DocumentCapability.Default;
		}
		[
		DescriptionAttribute("Gets or sets whether switching between Reading and Editing view modes using the ASPxClientSpreadsheet.SetViewMode is disabled."),
		DefaultValue(DocumentCapability.Default), NotifyParentProperty(true)
		]
		public DocumentCapability SwitchViewModes {
			// Follows the same pattern as the other capabilities; its Allowed flag below also uses
			// IsAllowed, so Default and Enabled both give true.
			get { return this.stateManager.GetPropertyValue("SwitchViewModes", DocumentCapability.Default); }
			set { this.stateManager.SetPropertyValue("SwitchViewModes", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool SwitchViewModesAllowed { get { return IsAllowed(SwitchViewModes); } }
		protected bool ShouldSerializeSwitchViewModes() {
			return SwitchViewModes != DocumentCapability.Default;
		}
		public override void Assign(PropertiesBase source) {
			// The finally block keeps BeginUpdate and EndUpdate paired even if a nested Assign
			// throws partway through.
			this.BeginUpdate();
			try {
				// The base state is copied first, and the capability values follow only when the
				// source is the same group type.
				base.Assign(source);
				var src = source as ASPxSpreadsheetBehaviorSettings;
				if(src != null) {
					// Every value is copied, including Default, so a source left at Default
					// overwrites an explicit local value through the setter.
					this.CreateNew = src.CreateNew;
					this.Open = src.Open;
					this.Save = src.Save;
					this.SaveAs = src.SaveAs;
					this.Print = src.Print;
					this.Copy = src.Copy;
					this.Paste = src.Paste;
					this.Cut = src.Cut;
					this.SwitchViewModes = src.SwitchViewModes;
					// The child instances here stay the same objects, because their properties
					// have private setters; only their values are replaced by each child's own
					// Assign.
					this.Worksheet.Assign(src.Worksheet);
					this.Row.Assign(src.Row);
					this.Column.Assign(src.Column);
				}
			}
			finally {
				this.EndUpdate();
			}
		}
		protected internal override bool ShouldSerialize() {
			// Child groups are checked first and the OR short-circuits. Example: if only
			// Worksheet.Delete is set to something other than Default, the first call returns
			// false, while evaluating the Worksheet group returns true and the rest is skipped.
			return Worksheet.ShouldSerialize() ||
				Row.ShouldSerialize() ||
				Column.ShouldSerialize() ||
				ShouldSerializeCreateNew() ||
				ShouldSerializeOpen() ||
				ShouldSerializeSave() ||
				ShouldSerializeSaveAs() ||
				ShouldSerializePrint() ||
				ShouldSerializeCopy() ||
				ShouldSerializePaste() ||
				ShouldSerializeCut()||
                ShouldSerializeSwitchViewModes();
		}
	}
	/// <summary>
	/// Sheet-level capabilities (insert, delete, rename, hide, unhide), stored in a state manager
	/// separate from the behavior group's manager.
	/// </summary>
	public class ASPxSpreadsheetWorksheetBehaviorOptions : ASPxSpreadsheetBehaviorOptionsBase, ISettingsWithExternalStateManager {
		SpreadsheetOptionsStateManager ISettingsWithExternalStateManager.StateManager { get { return this.stateManager; } }
		/// <summary>
		/// Has its own manager instance, so its keys cannot clash with keys of the same name in
		/// other groups.
		/// </summary>
		SpreadsheetOptionsStateManager stateManager = new SpreadsheetOptionsStateManager();
		public ASPxSpreadsheetWorksheetBehaviorOptions(IPropertiesOwner owner) : base(owner) {
		}
		[
		DescriptionAttribute("Gets or sets the document’s capability to insert new worksheets."),
		DefaultValue(DocumentCapability.Default), NotifyParentProperty(true)
		]
		public DocumentCapability Insert {
			// The same key-and-Default pattern as the behavior group; unset keys read as Default.
			get { return this.stateManager.GetPropertyValue("Insert", DocumentCapability.Default); }
			set { this.stateManager.SetPropertyValue("Insert", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool InsertAllowed { get { return IsAllowed(Insert); } }
		protected bool ShouldSerializeInsert() {
			return this.Insert != DocumentCapability.Default;
		}
		[
		DescriptionAttribute("Gets or sets the document’s capability to delete worksheets."),
		DefaultValue(DocumentCapability.Default), NotifyParentProperty(true)
		]
		public DocumentCapability Delete {
			get { return this.stateManager.GetPropertyValue("Delete", DocumentCapability.Default); }
			set { this.stateManager.SetPropertyValue("Delete", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool DeleteAllowed { get { return IsAllowed(Delete); } }
		protected bool ShouldSerializeDelete() {
			return this.Delete != DocumentCapability.Default;
		}
		[
		DescriptionAttribute("Gets or sets the document’s capability to rename worksheets."),
		DefaultValue(DocumentCapability.Default), NotifyParentProperty(true)
		]
		public DocumentCapability Rename {
			get { return this.stateManager.GetPropertyValue("Rename", DocumentCapability.Default); }
			set { this.stateManager.SetPropertyValue("Rename", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool RenameAllowed { get { return IsAllowed(Rename); } }
		protected bool ShouldSerializeRename() {
			return this.Rename != DocumentCapability.Default;
		}
		[
		DescriptionAttribute("Gets or sets the document’s capability to hide worksheets."),
		DefaultValue(DocumentCapability.Default), NotifyParentProperty(true)
		]
		public DocumentCapability Hide {
			get { return this.stateManager.GetPropertyValue("Hide", DocumentCapability.Default); }
			set { this.stateManager.SetPropertyValue("Hide", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HideAllowed { get { return IsAllowed(Hide); } }
		protected bool ShouldSerializeHide() {
			return this.Hide != DocumentCapability.Default;
		}
		[
		DescriptionAttribute("Gets or sets the document’s capability to unhide worksheets."),
		DefaultValue(DocumentCapability.Default), NotifyParentProperty(true)
		]
		public DocumentCapability Unhide {
			get { return this.stateManager.GetPropertyValue("Unhide", DocumentCapability.Default); }
			set { this.stateManager.SetPropertyValue("Unhide", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool UnhideAllowed { get { return IsAllowed(Unhide); } }
		protected bool ShouldSerializeUnhide() {
			return this.Unhide != DocumentCapability.Default;
		}
		public override void Assign(PropertiesBase source) {
			// Same paired BeginUpdate and EndUpdate as the behavior group, but with no child
			// groups to recurse into.
			this.BeginUpdate();
			try {
				base.Assign(source);
				// A source of any other type leaves the five capabilities untouched after the base
				// copy.
				var worksheetBehaviorSource = source as ASPxSpreadsheetWorksheetBehaviorOptions;
				if(worksheetBehaviorSource != null) {
					this.Insert = worksheetBehaviorSource.Insert;
					this.Delete = worksheetBehaviorSource.Delete;
					this.Rename = worksheetBehaviorSource.Rename;
					this.Hide = worksheetBehaviorSource.Hide;
					this.Unhide = worksheetBehaviorSource.Unhide;
				}
			}
			finally {
				this.EndUpdate();
			}
		}
		protected internal override bool ShouldSerialize() {
			// The checks run in a different order from the declarations, which has no effect on
			// the OR result; a value other than Default in any one of the five makes this return
			// true.
			return ShouldSerializeInsert() ||
				ShouldSerializeDelete() ||
				ShouldSerializeHide() ||
				ShouldSerializeUnhide() ||
				ShouldSerializeRename();
		}
	}
}
