/*
 * Provides two upload controls used inside the spreadsheet. SpreadsheetUploadControl is a
 * stand-alone uploader: it finds its nearest ASPxSpreadsheet ancestor, and if one exists, limits
 * uploads to image extensions during OnInit. It exposes its members through IUploadControl.
 * SpreadsheetFileManagerUploadControl is the uploader that both spreadsheet file managers create.
 * It only adds a spreadsheet script and client class name to FileManagerUploadControl.
 */
namespace DevExpress.Web.ASPxSpreadsheet {
	using System;
	using System.ComponentModel;
	using System.Web.UI.WebControls;
	using DevExpress.Web;
	using System.Web.UI;
	using System.Web;
	using DevExpress.Web.Internal.Dialogs;


	[ToolboxItem(false)]
	public sealed class SpreadsheetUploadControl : ASPxUploadControl, IUploadControl {
		internal const string ScriptName = "DevExpress.Web.ASPxSpreadsheet.Scripts.UI.UploadControl.js";
		public SpreadsheetUploadControl() : base() {
			// The ancestor search returns null when no spreadsheet encloses the control, and the
			// cast then leaves OwnerControl null.
			OwnerControl = (ASPxWebControl)FindParentSpreassheetControl();
		}
		protected override string GetClientObjectClassName() { return "ASPx.SpreadsheetUploadControl"; }
		protected override void RegisterIncludeScripts() {
			base.RegisterIncludeScripts();
			this.RegisterIncludeScript(typeof(SpreadsheetUploadControl), ScriptName);
		}
		protected override void OnInit(EventArgs e) {
			var parentSpreadsheet = FindParentSpreassheetControl();
			// The image extension list is set only when a spreadsheet ancestor exists; outside
			// one, the base validation settings stay as they are.
			if(parentSpreadsheet!=null) {
				ValidationSettings.AllowedFileExtensions = new string[] { ".bmp", ".dib", ".jpe", ".jpeg", ".jpg", ".gif", ".png" };
			}
			// The base OnInit runs after the extension list is set, so initialization sees the
			// restricted list.
			base.OnInit(e);
		}
		/// <summary>
		/// Walks up the Parent chain and returns the closest ASPxSpreadsheet, or null at the top of
		/// the tree.
		/// </summary>
		private ASPxSpreadsheet FindParentSpreassheetControl() {
			Control parentControl = Parent;
			while(parentControl != null) {
				if(parentControl is ASPxSpreadsheet) {
					return parentControl as ASPxSpreadsheet;
				}
				parentControl = parentControl.Parent;
			}
			return null;
		}
		#region IControl Members
		/// <summary>
		/// Forwarding members exposing the inherited properties, event and settings through
		/// IUploadControl and IControl.
		/// </summary>
		bool IUploadControl.ShowClearFileSelectionButton { 
			get { return ShowClearFileSelectionButton; }
			set { ShowClearFileSelectionButton = value; }
		}
		UploadControlUploadMode IUploadControl.UploadMode { 
			get { return UploadMode; }
			set { UploadMode = value; }
		}
		event EventHandler<FileUploadCompleteEventArgs> IUploadControl.FileUploadComplete {
			add { FileUploadComplete += value; }
			remove { FileUploadComplete -= value; }
		}
		UploadControlValidationSettings IUploadControl.ValidationSettings { get { return ValidationSettings; } }
		UploadControlClientSideEvents IControl<UploadControlClientSideEvents>.ClientSideEvents { get { return ClientSideEvents; } }
		string IControl.ClientInstanceName { get { return ClientInstanceName; } set { ClientInstanceName = value; } }
		Style IControl.ControlStyle { get { return ControlStyle; } }
		#endregion
	}

	[ToolboxItem(false)]
	public sealed class SpreadsheetFileManagerUploadControl : FileManagerUploadControl {
		internal const string UploadControlScriptName = "DevExpress.Web.ASPxSpreadsheet.Scripts.UI.FileManagerUploadControl.js";
		public SpreadsheetFileManagerUploadControl(ASPxWebControl owner, ASPxFileManager fileManager) : base(owner, fileManager) { }
		protected override void RegisterIncludeScripts() {
			base.RegisterIncludeScripts();
			// The spreadsheet script is registered after the base upload scripts.
			this.RegisterIncludeScript(typeof(SpreadsheetFileManagerUploadControl), UploadControlScriptName);
		}
		protected override string GetClientObjectClassName() { return "ASPx.SpreadsheetFileManagerUploadControl"; }
	}
}
