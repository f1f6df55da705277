/*
 * Adapts the general file manager control for use inside the rich edit control. It implements
 * IRichEditFileManager and forwards each IFileManager member to the inherited property or event of
 * the same name. GetCallbackResult runs the postback handling for the given argument string and
 * then builds the result. While IsRichEditCallback is true, the callback command result is always
 * included. The current folder is never reset to the initial one. Uploads go through a
 * RichEditFileManagerUploadControl, and advanced upload mode is turned off when remote state
 * storage is on.
 */
using System.ComponentModel;
using DevExpress.Web;
using System.Web.UI.WebControls;
using System.Web.UI;
using DevExpress.Web.Internal.Dialogs;
using DevExpress.Office.Web;
using DevExpress.Web.ASPxRichEdit.Internal;
using DevExpress.Web.Office.Internal;

namespace DevExpress.Web.ASPxRichEdit {
	[
	 ToolboxItem(false),
	]
	public class RichEditFileManager : ASPxFileManager, IRichEditFileManager {
		public RichEditFileManager() : base() {
			// When RemoteStateStorageModeOn is true, the expression is false whatever the setting
			// was. When it is false, the setting is assigned back unchanged.
			SettingsUpload.UseAdvancedUploadMode = !ServiceManager.RemoteStateStorageModeOn && SettingsUpload.UseAdvancedUploadMode;
		}
	
		#region IRichEditFileManager Members
		/// <summary>
		/// An auto-property with no initializer, so it starts as false until a caller sets it. In
		/// this class only IsNeedToAddCallbackCommandResult reads it.
		/// </summary>
		bool IRichEditFileManager.IsRichEditCallback {
			get;
			set;
		}
		protected override void RegisterIncludeScripts() {
			base.RegisterIncludeScripts();
			// Runs after the base registration, so the rich edit script is registered in addition
			// to the inherited file manager scripts.
			RegisterIncludeScript(typeof(RichEditFileManager), "DevExpress.Web.ASPxRichEdit.Scripts.FileManager.js");
		}
		protected override string GetClientObjectClassName() {
			// The client object class name reported for this control, paired with the script
			// registered above.
			return "ASPxClientRichEditFileManager";
		}
		object IRichEditFileManager.GetCallbackResult(string callbackArgs) {
			// The postback event is raised first, so callbackArgs has been handled before
			// GetCallbackResult builds the response.
			RaisePostBackEventCore(callbackArgs);
			return GetCallbackResult();
		}
		
		protected override bool IsNeedResetToInitialFolder() {
			// Always false, so the control keeps its current folder when the base asks whether to
			// reset.
			return false;
		}

		protected override bool IsNeedToAddCallbackCommandResult() {
			// True when the base already wants the result or when IsRichEditCallback is set. The
			// cast is needed because the flag is an explicit interface member.
			return base.IsNeedToAddCallbackCommandResult() || ((IRichEditFileManager)this).IsRichEditCallback;
		}

		protected override ASPxUploadControl CreateUploadControl(ASPxWebControl owner) {
			// Passes both the owner and this manager to the upload control.
			return new RichEditFileManagerUploadControl(owner, this);
		}
		ASPxUploadControl IRichEditFileManager.GetUploadControl() {
			// Exposes the protected GetUploadControl through the interface.
			return GetUploadControl();
		}
		#endregion
		#region IFileManager Members
		/// <summary>
		/// Explicit IFileManager members return the inherited properties unchanged, so code that
		/// holds only the interface reaches the same objects.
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
		/// Each interface event forwards add and remove to the inherited event, so handlers
		/// attached through IFileManager are stored on the control itself.
		/// </summary>
		event FileManagerFolderCreateEventHandler IFileManager.FolderCreating { add { FolderCreating += value; } remove { FolderCreating -= value; } }
		event FileManagerItemDeleteEventHandler IFileManager.ItemDeleting { add { ItemDeleting += value; } remove { ItemDeleting -= value; } }
		event FileManagerItemMoveEventHandler IFileManager.ItemMoving { add { ItemMoving += value; } remove { ItemMoving -= value; } }
		event FileManagerItemRenameEventHandler IFileManager.ItemRenaming { add { ItemRenaming += value; } remove { ItemRenaming -= value; } }
		event FileManagerFileUploadEventHandler IFileManager.FileUploading { add { FileUploading += value; } remove { FileUploading -= value; } }
		event FileManagerItemCopyEventHandler IFileManager.ItemCopying { add { ItemCopying += value; } remove { ItemCopying -= value; } }
		event FileManagerCloudProviderRequestEventHandler IFileManager.CloudProviderRequest { add { CloudProviderRequest += value; } remove { CloudProviderRequest -= value; } }

		/// <summary>
		/// IControl members forward as well. The ClientInstanceName setter writes straight through
		/// to the control's own property.
		/// </summary>
		FileManagerClientSideEvents IControl<FileManagerClientSideEvents>.ClientSideEvents { get { return ClientSideEvents; } }
		string IControl.ClientInstanceName { get { return ClientInstanceName; } set { ClientInstanceName = value; } }
		Style IControl.ControlStyle { get { return ControlStyle; } }
		#endregion
	}
}
