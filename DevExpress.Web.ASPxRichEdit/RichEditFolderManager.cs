/*
 * Builds a rich edit variant of the file manager in the same way as RichEditFileManager. It
 * implements IRichEditFileManager, registers FolderManager.js, reports
 * ASPxClientRichEditFolderManager as its client class, and forwards IFileManager members to the
 * inherited ones. Unlike RichEditFileManager, it declares no constructor and does not override
 * CreateUploadControl. Upload mode and the upload control therefore come from the base.
 */
using System.Web.UI;
using System.ComponentModel;
using DevExpress.Web.ASPxRichEdit.Internal;
using DevExpress.Web.Internal.Dialogs;

namespace DevExpress.Web.ASPxRichEdit {
	[ToolboxItem(false)]
	public class RichEditFolderManager : ASPxFileManager, IRichEditFileManager {
		#region IRichEditFileManager Members
		/// <summary>
		/// Starts as false and is read only by IsNeedToAddCallbackCommandResult in this class.
		/// </summary>
		bool IRichEditFileManager.IsRichEditCallback {
			get;
			set;
		}
		protected override void RegisterIncludeScripts() {
			base.RegisterIncludeScripts();
			// Registered after the base scripts, so it adds to them and does not replace them.
			RegisterIncludeScript(typeof(RichEditFolderManager), "DevExpress.Web.ASPxRichEdit.Scripts.FolderManager.js");
		}
		protected override string GetClientObjectClassName() {
			return "ASPxClientRichEditFolderManager";
		}
		object IRichEditFileManager.GetCallbackResult(string callbackArgs) {
			// The event is raised before the result is built, so the response comes after
			// callbackArgs has been handled.
			RaisePostBackEventCore(callbackArgs);
			return GetCallbackResult();
		}
		/// <summary>
		/// Always false, so the current folder is kept.
		/// </summary>
		protected override bool IsNeedResetToInitialFolder() {
			return false;
		}
		protected override bool IsNeedToAddCallbackCommandResult() {
			// The result is included when the base asks for it or while the rich edit flag is set.
			return base.IsNeedToAddCallbackCommandResult() || ((IRichEditFileManager)this).IsRichEditCallback;
		}
		ASPxUploadControl IRichEditFileManager.GetUploadControl() {
			return GetUploadControl();
		}
		#endregion
		
		#region IFileManager Members
		/// <summary>
		/// These interface properties return the inherited objects as they are.
		/// </summary>
		FileManagerStyles IFileManager.Styles { get { return Styles; } }
		FileManagerImages IFileManager.Images { get { return Images; } }
		FileManagerSettings IFileManager.Settings { get { return Settings; } }
		FileManagerSettingsEditing IFileManager.SettingsEditing { get { return SettingsEditing; } }
		FileManagerSettingsFolders IFileManager.SettingsFolders { get { return SettingsFolders; } }
		FileManagerSettingsToolbar IFileManager.SettingsToolbar { get { return SettingsToolbar; } }
		FileManagerSettingsUpload IFileManager.SettingsUpload { get { return SettingsUpload; } }
		FileManagerSettingsPermissions IFileManager.SettingsPermissions { get { return SettingsPermissions; } }
		FileManagerSettingsFileList IFileManager.SettingsFileList { get { return SettingsFileList; } }
		FileManagerSettingsAdaptivity IFileManager.SettingsAdaptivity { get { return SettingsAdaptivity; } }

		/// <summary>
		/// Event accessors forward to the inherited events, so handlers live on this control.
		/// </summary>
		event FileManagerFolderCreateEventHandler IFileManager.FolderCreating { add { FolderCreating += value; } remove { FolderCreating -= value; } }
		event FileManagerItemDeleteEventHandler IFileManager.ItemDeleting { add { ItemDeleting += value; } remove { ItemDeleting -= value; } }
		event FileManagerItemMoveEventHandler IFileManager.ItemMoving { add { ItemMoving += value; } remove { ItemMoving -= value; } }
		event FileManagerItemRenameEventHandler IFileManager.ItemRenaming { add { ItemRenaming += value; } remove { ItemRenaming -= value; } }
		event FileManagerFileUploadEventHandler IFileManager.FileUploading { add { FileUploading += value; } remove { FileUploading -= value; } }
		event FileManagerItemCopyEventHandler IFileManager.ItemCopying { add { ItemCopying += value; } remove { ItemCopying -= value; } }
		event FileManagerCloudProviderRequestEventHandler IFileManager.CloudProviderRequest { add { CloudProviderRequest += value; } remove { CloudProviderRequest -= value; } }

		/// <summary>
		/// The ControlStyle type is fully qualified here because this file does not import
		/// System.Web.UI.WebControls.
		/// </summary>
		FileManagerClientSideEvents IControl<FileManagerClientSideEvents>.ClientSideEvents { get { return ClientSideEvents; } }
		string IControl.ClientInstanceName { get { return ClientInstanceName; } set { ClientInstanceName = value; } }
		System.Web.UI.WebControls.Style IControl.ControlStyle { get { return ControlStyle; } }
		#endregion
	}
}
