/*
 * Provides the spreadsheet's file manager: an ASPxFileManager that adds a spreadsheet client
 * script, client class name, style set and upload control, and exposes its members through
 * ISpreadsheetFileManager and the IFileManager/IControl interfaces. When the spreadsheet handles a
 * callback, it passes the arguments to GetCallbackResult, which runs the file manager command and
 * then builds the reply. SetSpreadsheetWorkingFolder points InitialFolder at the open document's
 * folder, but only when that folder lies under the spreadsheet's working directory. The
 * IsSpreadsheetCallback flag, set from outside, makes the callback reply carry the command result.
 */
namespace DevExpress.Web.ASPxSpreadsheet {
	using System;
	using System.ComponentModel;
	using DevExpress.Web;
	using System.Web.UI;
	using DevExpress.Web.Internal;
	using System.Web.UI.WebControls;
#pragma warning disable 1591
	using DevExpress.Web.Internal.Dialogs;
#pragma warning restore 1591
	using DevExpress.Web.ASPxSpreadsheet.Internal;
	using System.IO;
	using DevExpress.Web.ASPxSpreadsheet.Rendering;

	[ToolboxItem(false)]
	public class SpreadsheetFileManager : ASPxFileManager, ISpreadsheetFileManager {
		/// <summary>
		/// Name of the embedded client script that RegisterIncludeScripts adds after the base file
		/// manager scripts.
		/// </summary>
		protected internal const string ScriptName = "DevExpress.Web.ASPxSpreadsheet.Scripts.UI.FileManager.js";
		/// <summary>
		/// Set by the spreadsheet when it routes a callback here; IsNeedToAddCallbackCommandResult
		/// reads it.
		/// </summary>
		bool ISpreadsheetFileManager.IsSpreadsheetCallback { get; set; }
		#region IControl, IFileManager members
		/// <summary>
		/// These explicit members forward to the inherited properties and events, so code that
		/// holds the control as IFileManager or IControl reaches the same settings and handlers.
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
			// Base scripts are registered first, so the spreadsheet script is included after them.
			base.RegisterIncludeScripts();
			this.RegisterIncludeScript(typeof(SpreadsheetFileManager), ScriptName);
		}
		protected override StylesBase CreateStyles() {
			return new SpreadsheetFileManagerStyles(this);
		}
		protected override string GetClientObjectClassName() { return "ASPx.SpreadsheetFileManager"; }
		/// <summary>
		/// Order matters: RaisePostBackEventCore runs the command named in the arguments before
		/// GetCallbackResult builds the reply, so the reply shows the command's effect.
		/// </summary>
		object ISpreadsheetFileManager.GetCallbackResult(string callbackArgs) {
			RaisePostBackEventCore(callbackArgs);
			return GetCallbackResult();
		}
		/// <summary>
		/// Returning false opts out of the base class's reset to the initial folder.
		/// </summary>
		protected override bool IsNeedResetToInitialFolder() {
			return false;
		}
		/// <summary>
		/// Both spreadsheet managers use the spreadsheet-specific upload control, which is given
		/// the owner and this file manager.
		/// </summary>
		protected override ASPxUploadControl CreateUploadControl(ASPxWebControl owner) {
			return new SpreadsheetFileManagerUploadControl(owner, this);
		}
		protected override bool IsNeedToAddCallbackCommandResult() {
			// A command result is added when the base class asks for one, or when the spreadsheet
			// set the callback flag, even if the base class would not.
			return base.IsNeedToAddCallbackCommandResult() || ((ISpreadsheetFileManager)this).IsSpreadsheetCallback;
		}
		void ISpreadsheetFileManager.SetSpreadsheetWorkingFolder(ASPxSpreadsheet spreadsheet) {
			string currentFileFullPath = spreadsheet.GetCurrentDocumentPath();
			// When no document is open the path is empty. In that case the check below fails for
			// any non-empty working folder, and InitialFolder keeps its value.
			string currentFileRelPath = string.IsNullOrEmpty(currentFileFullPath) ? "" : UrlUtils.NormalizeRelativePath(Path.GetDirectoryName(currentFileFullPath));
			string workingFolderFullPath = UrlUtils.ResolvePhysicalPath(spreadsheet.GetWorkDirectory());
			// Both paths are lowercased only for the comparison, so the prefix test ignores case.
			if (IsCurrentFileLocatedBelowWorkingFolder(workingFolderFullPath.ToLower(), currentFileRelPath.ToLower())) {
				// Removes the working folder text from the file's folder, keeping the part below
				// it. For example, a working folder "c:\docs" and a file folder "c:\docs\reports"
				// pass the check, and "\reports" becomes the initial folder.
				Settings.InitialFolder = currentFileRelPath.Replace(workingFolderFullPath, "");
			}
		}
		ASPxUploadControl ISpreadsheetFileManager.GetUploadControl() {
			return GetUploadControl();
		}
		/// <summary>
		/// Plain prefix test on the strings it is given. A folder equal to the working folder also
		/// counts as below it.
		/// </summary>
		protected bool IsCurrentFileLocatedBelowWorkingFolder(string workingFolderPath, string fileLocatedFolderPath) {
			return fileLocatedFolderPath.StartsWith(workingFolderPath);
		}
	}
}
