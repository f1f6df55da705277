/*
 * Provides the spreadsheet's folder manager. It is an ASPxFileManager set up like the spreadsheet
 * file manager, but it registers a folder-manager client script and client class name. It shares
 * the spreadsheet file-manager styles and the spreadsheet upload control. It exposes the same
 * ISpreadsheetFileManager members, so the spreadsheet can drive it the same way: it sets
 * IsSpreadsheetCallback, then passes callback arguments to GetCallbackResult. Unlike the file
 * manager, it leaves InitialFolder alone when asked to follow the spreadsheet's working folder.
 */
namespace DevExpress.Web.ASPxSpreadsheet {
	using System.ComponentModel;
	using DevExpress.Web;
	using System.Web.UI;
	using DevExpress.Web.Internal;
	using System.Web.UI.WebControls;
#pragma warning disable 1591
	using DevExpress.Web.Internal.Dialogs;
#pragma warning restore 1591
	using DevExpress.Web.ASPxSpreadsheet.Internal;

	[ToolboxItem(false)]
	public class SpreadsheetFolderManager : ASPxFileManager, ISpreadsheetFileManager {
		/// <summary>
		/// Embedded client script that RegisterIncludeScripts adds after the base scripts.
		/// </summary>
		protected internal const string ScriptName = "DevExpress.Web.ASPxSpreadsheet.Scripts.UI.FolderManager.js";
		/// <summary>
		/// Set from outside when a callback comes through the spreadsheet; it forces the command
		/// result into the reply.
		/// </summary>
		bool ISpreadsheetFileManager.IsSpreadsheetCallback { get; set; }
		#region IControl, IFileManager members
		/// <summary>
		/// Forwarding members that present the inherited settings and events through IFileManager
		/// and IControl.
		/// </summary>
		FileManagerStyles IFileManager.Styles { get { return base.Styles; } }
		FileManagerImages IFileManager.Images { get { return Images; } }
		FileManagerSettings IFileManager.Settings { get { return Settings; } }
		FileManagerSettingsEditing IFileManager.SettingsEditing { get { return SettingsEditing; } }
		FileManagerSettingsFolders IFileManager.SettingsFolders { get { return SettingsFolders; } }
		FileManagerSettingsToolbar IFileManager.SettingsToolbar { get { return SettingsToolbar; } }
		FileManagerSettingsUpload IFileManager.SettingsUpload { get { return SettingsUpload; } }
		FileManagerSettingsPermissions IFileManager.SettingsPermissions { get { return SettingsPermissions; } }
		FileManagerSettingsFileList IFileManager.SettingsFileList { get { return SettingsFileList; } }
		FileManagerSettingsAdaptivity IFileManager.SettingsAdaptivity { get { return SettingsAdaptivity; } }
		event FileManagerFolderCreateEventHandler IFileManager.FolderCreating { add { FolderCreating += value; } remove { FolderCreating -= value; } }
		event FileManagerItemDeleteEventHandler IFileManager.ItemDeleting { add { ItemDeleting += value; } remove { ItemDeleting -= value; } }
		event FileManagerItemMoveEventHandler IFileManager.ItemMoving { add { ItemMoving += value; } remove { ItemMoving -= value; } }
		event FileManagerItemRenameEventHandler IFileManager.ItemRenaming { add { ItemRenaming += value; } remove { ItemRenaming -= value; } }
		event FileManagerFileUploadEventHandler IFileManager.FileUploading { add { FileUploading += value; } remove { FileUploading -= value; } }
		event FileManagerItemCopyEventHandler IFileManager.ItemCopying { add { ItemCopying += value; } remove { ItemCopying -= value; } }
		event FileManagerCloudProviderRequestEventHandler IFileManager.CloudProviderRequest { add { CloudProviderRequest += value; } remove { CloudProviderRequest -= value; } }
		FileManagerClientSideEvents IControl<FileManagerClientSideEvents>.ClientSideEvents { get { return ClientSideEvents; } }
		string IControl.ClientInstanceName { get { return ClientInstanceName; } set { ClientInstanceName = value; } }
		Style IControl.ControlStyle { get { return ControlStyle; } }
		#endregion
		protected override void RegisterIncludeScripts() {
			base.RegisterIncludeScripts();
			this.RegisterIncludeScript(typeof(SpreadsheetFolderManager), ScriptName);
		}
		protected override StylesBase CreateStyles() {
			// Uses the same style class as the spreadsheet file manager.
			return new SpreadsheetFileManagerStyles(this);
		}
		/// <summary>
		/// Differs from the file manager's client class name, so the browser side creates a
		/// folder-manager object.
		/// </summary>
		protected override string GetClientObjectClassName() { return "ASPx.SpreadsheetFolderManager"; }
		object ISpreadsheetFileManager.GetCallbackResult(string callbackArgs) {
			// Executes the requested command first, so the reply built next reflects it.
			RaisePostBackEventCore(callbackArgs);
			return GetCallbackResult();
		}
		/// <summary>
		/// Opts out of the base class's reset to the initial folder.
		/// </summary>
		protected override bool IsNeedResetToInitialFolder() {
			return false;
		}
		protected override bool IsNeedToAddCallbackCommandResult() {
			// Adds the command result when either the base class needs it or the spreadsheet flag
			// is set.
			return base.IsNeedToAddCallbackCommandResult() || ((ISpreadsheetFileManager)this).IsSpreadsheetCallback;
		}
		/// <summary>
		/// Intentionally does nothing: the folder manager keeps its configured InitialFolder rather
		/// than following the open document.
		/// </summary>
		void ISpreadsheetFileManager.SetSpreadsheetWorkingFolder(ASPxSpreadsheet spreadsheet) {
		}

		protected override ASPxUploadControl CreateUploadControl(ASPxWebControl owner) {
			// Same upload control as the file manager, bound to this instance.
			return new SpreadsheetFileManagerUploadControl(owner, this);
		}
		ASPxUploadControl ISpreadsheetFileManager.GetUploadControl() {
			return GetUploadControl();
		}
	}
}
