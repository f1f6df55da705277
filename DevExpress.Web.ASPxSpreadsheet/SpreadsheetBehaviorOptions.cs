/*
 * Holds the settings objects for a spreadsheet web control: which row and column edits are
 * permitted, options for several dialogs, and the loading panel. The row and column classes keep
 * their six DocumentCapability values in a private SpreadsheetOptionsStateManager, which they
 * expose only through ISettingsWithExternalStateManager. Each of those values has a read-only
 * companion flag computed by the base IsAllowed, and a ShouldSerializeX method that reports
 * whether it differs from Default. The dialog classes instead store their values through the base
 * Get/Set property helpers, each with a fixed default. Every Assign copies base state first, then
 * the class's own values when the source has the same type, inside a BeginUpdate/EndUpdate pair.
 */
using System.ComponentModel;
using DevExpress.XtraSpreadsheet;
using DevExpress.Web.ASPxSpreadsheet.Internal;
namespace DevExpress.Web.ASPxSpreadsheet {
	/// <summary>
	/// Row edit permissions, kept in this instance's own state manager rather than the base
	/// property storage; ShouldSerialize is true once any of the six values leaves Default.
	/// </summary>
	public class ASPxSpreadsheetRowBehaviorOptions : ASPxSpreadsheetBehaviorOptionsBase, ISettingsWithExternalStateManager {
		/// <summary>
		/// Explicit interface implementation, so the manager is reachable only through an
		/// ISettingsWithExternalStateManager reference and not from the public surface of the
		/// class.
		/// </summary>
		SpreadsheetOptionsStateManager ISettingsWithExternalStateManager.StateManager { get { return stateManager; } }
		/// <summary>
		/// Created once per instance by the field initializer; all six keys ("Insert" through
		/// "AutoFit") live here, so two options objects never share values.
		/// </summary>
		SpreadsheetOptionsStateManager stateManager = new SpreadsheetOptionsStateManager();
		public ASPxSpreadsheetRowBehaviorOptions(IPropertiesOwner owner) : base(owner) { }
		#region Properties
		#region #Insert
		[
		Description("Gets or sets the document’s capability to insert new rows."),
		DefaultValue(DocumentCapability.Default),
		NotifyParentProperty(true),
		]
		public DocumentCapability Insert {
			// The string key must match the setter's key exactly, or reads and writes would go to
			// different entries; Default is passed as the fallback value.
			get { return stateManager.GetPropertyValue("Insert", DocumentCapability.Default); }
			// Passes the same key and default as the getter, so that a value written here is the
			// one read back.
			set { stateManager.SetPropertyValue("Insert", DocumentCapability.Default, value); }
		}
		/// <summary>
		/// The flag is computed from Insert, so it is hidden from the property grid and from markup
		/// serialization; persisting it as well would store the same setting twice.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool InsertAllowed { get { return IsAllowed(Insert); } }
		/// <summary>
		/// Follows the component-model ShouldSerializeX naming, so the designer writes Insert to
		/// markup only when it is not Default; ShouldSerialize below also calls it.
		/// </summary>
		protected bool ShouldSerializeInsert() { return Insert != DocumentCapability.Default; }
		#endregion
		#region #Delete
		[
		Description("Gets or sets the document’s capability to delete rows"),
		DefaultValue(DocumentCapability.Default),
		NotifyParentProperty(true),
		]
		public DocumentCapability Delete { 
			get { return stateManager.GetPropertyValue("Delete", DocumentCapability.Default); }
			set { stateManager.SetPropertyValue("Delete", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool DeleteAllowed { get { return IsAllowed(Delete); } }
		protected bool ShouldSerializeDelete() { return Delete != DocumentCapability.Default; }
		#endregion
		#region #Resize
		[ 
		Description("Gets or sets the document’s capability to change row heights."), 
		DefaultValue(DocumentCapability.Default), 
		NotifyParentProperty(true),
		]
		public DocumentCapability Resize { 
			get { return stateManager.GetPropertyValue("Resize", DocumentCapability.Default); }
			set { stateManager.SetPropertyValue("Resize", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool ResizeAllowed { get { return IsAllowed(Resize); } }
		protected bool ShouldSerializeResize() { return Resize != DocumentCapability.Default; }
		#endregion
		#region #Hide
		[
		Description("Gets or sets the document’s capability to hide rows."),
		DefaultValue(DocumentCapability.Default),
		NotifyParentProperty(true),
		]
		public DocumentCapability Hide {
			get { return stateManager.GetPropertyValue("Hide", DocumentCapability.Default); }
			set { stateManager.SetPropertyValue("Hide", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HideAllowed { get { return IsAllowed(Hide); } }
		protected bool ShouldSerializeHide() { return Hide != DocumentCapability.Default; }
		#endregion
		#region #Unhide
		[
		Description("Gets or sets the document’s capability to unhide rows."),
		DefaultValue(DocumentCapability.Default),
		NotifyParentProperty(true),
		]
		public DocumentCapability Unhide {
			get { return stateManager.GetPropertyValue("Unhide", DocumentCapability.Default); }
			set { stateManager.SetPropertyValue("Unhide", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool UnhideAllowed { get { return IsAllowed(Unhide); } }
		protected bool ShouldSerializeUnhide() { return Unhide != DocumentCapability.Default; }
		#endregion
		#region #AutoFit
		[
		Description("Gets or sets the document’s capability to adjust row height to accommodate cell content."), 
		DefaultValue(DocumentCapability.Default), 
		NotifyParentProperty(true),
		]
		public DocumentCapability AutoFit { 
			// Same key-plus-default pattern as the other five properties; AutoFit is counted in
			// ShouldSerialize like the rest.
			get { return stateManager.GetPropertyValue("AutoFit", DocumentCapability.Default); }
			set { stateManager.SetPropertyValue("AutoFit", DocumentCapability.Default, value); }
		}
		[
		Browsable(false), 
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		]
		public bool AutoFitAllowed { get { return IsAllowed(AutoFit); } }
		protected bool ShouldSerializeAutoFit() { return AutoFit != DocumentCapability.Default; }
		#endregion
		#endregion
		/// <summary>
		/// base.Assign runs first so inherited state is copied before the row values. If the source
		/// is some other PropertiesBase type, only the base part is copied and the six values stay
		/// as they were.
		/// </summary>
		public override void Assign(PropertiesBase source) {
			// Brackets the six setter calls as one update; the finally block makes EndUpdate run
			// even if base.Assign or a setter throws.
			BeginUpdate();
			try {
				base.Assign(source);
				ASPxSpreadsheetRowBehaviorOptions rowBehaviorOptions = source as ASPxSpreadsheetRowBehaviorOptions;
				if(rowBehaviorOptions != null) {
					Insert = rowBehaviorOptions.Insert;
					Delete = rowBehaviorOptions.Delete;
					Resize = rowBehaviorOptions.Resize;
					Hide = rowBehaviorOptions.Hide;
					Unhide = rowBehaviorOptions.Unhide;
					AutoFit = rowBehaviorOptions.AutoFit;
				}
			}
			finally {
				EndUpdate();
			}
		}
		/// <summary>
		/// The OR short-circuits at the first non-default value. Example: only Hide set to
		/// something other than Default means the first three checks are false and
		/// ShouldSerializeHide makes the result true. If all six are Default, the result is false.
		/// </summary>
		protected internal override bool ShouldSerialize() {
			return ShouldSerializeInsert() || ShouldSerializeDelete() || ShouldSerializeResize() || ShouldSerializeAutoFit() || ShouldSerializeHide() || ShouldSerializeUnhide();
		}
	}
	/// <summary>
	/// Column counterpart of the row options, with the same six keys; its separate manager keeps
	/// the column "Insert" apart from the row "Insert".
	/// </summary>
	public class ASPxSpreadsheetColumnBehaviorOptions : ASPxSpreadsheetBehaviorOptionsBase, ISettingsWithExternalStateManager {
		SpreadsheetOptionsStateManager ISettingsWithExternalStateManager.StateManager { get { return stateManager; } }
		/// <summary>
		/// One manager per column options instance, not shared with the row options.
		/// </summary>
		SpreadsheetOptionsStateManager stateManager = new SpreadsheetOptionsStateManager();
		public ASPxSpreadsheetColumnBehaviorOptions(IPropertiesOwner owner) : base(owner) { }
		#region Properties
		#region #Insert
		[
		Description("Gets or sets the document’s capability to insert new columns."),
		DefaultValue(DocumentCapability.Default),
		NotifyParentProperty(true),
		]
		public DocumentCapability Insert { 
			// Same key, default and fallback pattern as the row class; the key must equal the
			// setter's.
			get { return stateManager.GetPropertyValue("Insert", DocumentCapability.Default); }
			set { stateManager.SetPropertyValue("Insert", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool InsertAllowed { get { return IsAllowed(Insert); } }
		protected bool ShouldSerializeInsert() { return Insert != DocumentCapability.Default; }
		#endregion
		#region #Delete
		[
		Description("Gets or sets the document’s capability to delete columns."),
		DefaultValue(DocumentCapability.Default),
		NotifyParentProperty(true),
		]
		public DocumentCapability Delete {
			get { return stateManager.GetPropertyValue("Delete", DocumentCapability.Default); }
			set { stateManager.SetPropertyValue("Delete", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool DeleteAllowed { get { return IsAllowed(Delete); } }
		protected bool ShouldSerializeDelete() { return Delete != DocumentCapability.Default; }
		#endregion
		#region #Resize
		[
		Description("Gets or sets the document’s capability to change the column width."),
		DefaultValue(DocumentCapability.Default),
		NotifyParentProperty(true),
		]
		public DocumentCapability Resize {
			get { return stateManager.GetPropertyValue("Resize", DocumentCapability.Default); }
			set { stateManager.SetPropertyValue("Resize", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool ResizeAllowed { get { return IsAllowed(Resize); } }
		protected bool ShouldSerializeResize() { return Resize != DocumentCapability.Default; }
		#endregion
		#region #Hide
		[
		Description("Gets or sets the document’s capability to hide columns."),
		DefaultValue(DocumentCapability.Default),
		NotifyParentProperty(true),
		]
		public DocumentCapability Hide {
			get { return stateManager.GetPropertyValue("Hide", DocumentCapability.Default); }
			set { stateManager.SetPropertyValue("Hide", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HideAllowed { get { return IsAllowed(Hide); } }
		protected bool ShouldSerializeHide() { return Hide != DocumentCapability.Default; }
		#endregion
		#region #Unhide
		[
		Description("Gets or sets the document’s capability to unhide columns."),
		DefaultValue(DocumentCapability.Default),
		NotifyParentProperty(true),
		]
		public DocumentCapability Unhide {
			get { return stateManager.GetPropertyValue("Unhide", DocumentCapability.Default); }
			set { stateManager.SetPropertyValue("Unhide", DocumentCapability.Default, value); }
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool UnhideAllowed { get { return IsAllowed(Unhide); } }
		protected bool ShouldSerializeUnhide() { return Unhide != DocumentCapability.Default; }
		#endregion
		#region #AutoFit
		[
		Description("Gets or sets the document’s capability to adjust the column width to accommodate cell content."), 
		DefaultValue(DocumentCapability.Default), 
		NotifyParentProperty(true),
		]
		public DocumentCapability AutoFit { 
			get { return stateManager.GetPropertyValue("AutoFit", DocumentCapability.Default); }
			set { stateManager.SetPropertyValue("AutoFit", DocumentCapability.Default, value); }
		}
		[
		Browsable(false), 
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		]
		public bool AutoFitAllowed { get { return IsAllowed(AutoFit); } }
		protected bool ShouldSerializeAutoFit() { return AutoFit != DocumentCapability.Default; }
		#endregion
		#endregion
		/// <summary>
		/// The same-type check below means a row options source copies only base state into a
		/// column options object, even though both have the same property names.
		/// </summary>
		public override void Assign(PropertiesBase source) {
			BeginUpdate();
			try {
				base.Assign(source);
				// The as-cast yields null for any other type, which skips the column copy instead
				// of throwing.
				ASPxSpreadsheetColumnBehaviorOptions colOptions = source as ASPxSpreadsheetColumnBehaviorOptions;
				if(colOptions != null) {
					Insert = colOptions.Insert;
					Delete = colOptions.Delete;
					Resize = colOptions.Resize;
					Hide = colOptions.Hide;
					Unhide = colOptions.Unhide;
					AutoFit = colOptions.AutoFit;
				}
			}
			finally {
				EndUpdate();
			}
		}
		/// <summary>
		/// True when any column capability differs from Default; the order of the OR terms does not
		/// change the result.
		/// </summary>
		protected internal override bool ShouldSerialize() {
			return ShouldSerializeInsert() || ShouldSerializeDelete() || ShouldSerializeResize() || ShouldSerializeAutoFit() || ShouldSerializeHide() || ShouldSerializeUnhide();
		}
	}
	/// <summary>
	/// Insert Link dialog option, stored through the base bool property helpers rather than a state
	/// manager.
	/// </summary>
	public class SpreadsheetInsertLinkDialogSettings : ASPxSpreadsheetSettingsBase {
		public SpreadsheetInsertLinkDialogSettings(IPropertiesOwner owner) : base(owner) { }
		#region Properties
		[
		Description("Gets or sets a value that specifies whether a section that allows an e-mail address to be entered is displayed within the Insert Link dialog form."),
		DefaultValue(true),
		NotifyParentProperty(true),
		]
		public bool ShowEmailAddressSection {
			// True is passed as the default both here and in DefaultValue(true), so the designer
			// and the getter agree on the unset value.
			get { return GetBoolProperty("ShowEmailAddressSection", true); }
			set { SetBoolProperty("ShowEmailAddressSection", true, value); }
		}
		#endregion Properties
		/// <summary>
		/// Copies ShowEmailAddressSection only from another SpreadsheetInsertLinkDialogSettings;
		/// any other source type updates only the base state.
		/// </summary>
		public override void Assign(PropertiesBase source) {
			BeginUpdate();
			try {
				base.Assign(source);
				SpreadsheetInsertLinkDialogSettings sourceSettings = source as SpreadsheetInsertLinkDialogSettings;
				if(sourceSettings != null) {
					ShowEmailAddressSection = sourceSettings.ShowEmailAddressSection;
				}
			}
			finally {
				EndUpdate();
			}
		}
	}
	/// <summary>
	/// Insert Picture dialog option, stored the same way as the Insert Link setting, with true as
	/// the default.
	/// </summary>
	public class SpreadsheetInsertPictureDialogSettings : ASPxSpreadsheetSettingsBase {
		public SpreadsheetInsertPictureDialogSettings(IPropertiesOwner owner) : base(owner) { }
		#region Properties
		[
		Description("Gets or sets a value that specifies whether a section that allows end-users to upload their local files is displayed within the Insert Picture dialog form."),
		DefaultValue(true),
		NotifyParentProperty(true),
		]
		public bool ShowFileUploadSection {
			get { return GetBoolProperty("ShowFileUploadSection", true); }
			set { SetBoolProperty("ShowFileUploadSection", true, value); }
		}
		#endregion Properties
		/// <summary>
		/// Same Assign pattern: base first, then the single flag when the source type matches, all
		/// inside one update bracket.
		/// </summary>
		public override void Assign(PropertiesBase source) {
			BeginUpdate();
			try {
				base.Assign(source);
				SpreadsheetInsertPictureDialogSettings sourceSettings = source as SpreadsheetInsertPictureDialogSettings;
				if(sourceSettings != null) {
					ShowFileUploadSection = sourceSettings.ShowFileUploadSection;
				}
			}
			finally {
				EndUpdate();
			}
		}
	}
	/// <summary>
	/// Save File dialog options: one enum value and one string, both kept in base property storage.
	/// </summary>
	public class SpreadsheetSaveFileDialogSettings : ASPxSpreadsheetSettingsBase {
		public SpreadsheetSaveFileDialogSettings(IPropertiesOwner owner) : base(owner) { }
		#region Properties
		[
		Description("Gets or sets a value that specifies which sections are displayed within the Save File dialog form."),
		NotifyParentProperty(true),
		DefaultValue(SaveFileDialogDisplaySectionMode.ShowAllSections),
		]
		public SaveFileDialogDisplaySectionMode DisplaySectionMode {
			// The generic type argument selects the enum type read from storage; ShowAllSections
			// is the fallback and matches DefaultValue.
			get { return GetEnumProperty<SaveFileDialogDisplaySectionMode>("DisplaySectionMode", SaveFileDialogDisplaySectionMode.ShowAllSections); }
			set { SetEnumProperty("DisplaySectionMode", SaveFileDialogDisplaySectionMode.ShowAllSections, value); }
		}
		[
		Description("Specifies the window or frame at which to target the download copy dialog."),
		NotifyParentProperty(true),
		DefaultValue(""),
		Localizable(false),
		]
		public string DownloadCopyTarget {
			// An empty string is both the fallback and the DefaultValue, so an unset target is not
			// written to markup; Localizable(false) keeps it out of resource localization.
			get { return GetStringProperty("DownloadCopyTarget", ""); }
			set { SetStringProperty("DownloadCopyTarget", "", value); }
		}
		#endregion Properties
		/// <summary>
		/// Copies both dialog values only when the source is a SpreadsheetSaveFileDialogSettings;
		/// other types get the base copy only.
		/// </summary>
		public override void Assign(PropertiesBase source) {
			BeginUpdate();
			try {
				base.Assign(source);
				SpreadsheetSaveFileDialogSettings sourceSettings = source as SpreadsheetSaveFileDialogSettings;
				if(sourceSettings != null) {
					DisplaySectionMode = sourceSettings.DisplaySectionMode;
					DownloadCopyTarget = sourceSettings.DownloadCopyTarget;
				}
			}
			finally {
				EndUpdate();
			}
		}
	}
	/// <summary>
	/// Format Cells dialog option holding one enum value, with Auto as its default.
	/// </summary>
	public class SpreadsheetFormatCellsDialogSettings : ASPxSpreadsheetSettingsBase {
		public SpreadsheetFormatCellsDialogSettings(IPropertiesOwner owner) : base(owner) { }
		#region Properties
		[
		Description(""),
		NotifyParentProperty(true),
		DefaultValue(FormatCellsSampleUpdateMode.Auto),
		]
		public FormatCellsSampleUpdateMode SampleUpdateMode {
			// Getter and setter use the same key and the same Auto default, which also matches
			// DefaultValue.
			get { return GetEnumProperty<FormatCellsSampleUpdateMode>("SampleUpdateMode", FormatCellsSampleUpdateMode.Auto); }
			set { SetEnumProperty("SampleUpdateMode", FormatCellsSampleUpdateMode.Auto, value); }
		}
		#endregion Properties
		/// <summary>
		/// Same Assign pattern as the other dialog settings: base first, then SampleUpdateMode when
		/// the source type matches.
		/// </summary>
		public override void Assign(PropertiesBase source) {
			BeginUpdate();
			try {
				base.Assign(source);
				SpreadsheetFormatCellsDialogSettings sourceSettings = source as SpreadsheetFormatCellsDialogSettings;
				if(sourceSettings != null) {
					SampleUpdateMode = sourceSettings.SampleUpdateMode;
				}
			}
			finally {
				EndUpdate();
			}
		}
	}
	/// <summary>
	/// Adds no members; it only passes the owning ASPxSpreadsheet to the SettingsLoadingPanel
	/// constructor.
	/// </summary>
	public class ASPxSpreadsheetLoadingPanelSettings : SettingsLoadingPanel {
		public ASPxSpreadsheetLoadingPanelSettings(ASPxSpreadsheet spreadsheet) : base(spreadsheet) { }
	}
}
