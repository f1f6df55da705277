/*
 * Holds the rich edit control's authentication options (e-mail, group, password, user name) in a
 * private RichEditOptionsStateManager rather than in fields. Every getter and setter goes through
 * that manager under a string key, with an empty-string default. The manager is reachable only
 * through the explicit ISettingsWithExternalStateManager implementation. Assign first lets the
 * base class copy what it knows, then copies the four strings when the source is of this same
 * type.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using DevExpress.Web.ASPxRichEdit.Internal;
using DevExpress.XtraRichEdit;
using DevExpress.Utils.Controls;

namespace DevExpress.Web.ASPxRichEdit {
	public class ASPxRichEditAuthenticationSettings : AuthenticationOptions, ISettingsWithExternalStateManager {
		/// <summary>
		/// Created once per instance and never replaced. All four overridden properties read and
		/// write here rather than calling the base class.
		/// </summary>
		readonly RichEditOptionsStateManager stateManager = new RichEditOptionsStateManager();
		RichEditOptionsStateManager ISettingsWithExternalStateManager.StateManager { get { return stateManager; } }

		[DevExpressXtraRichEditLocalizedDescription("AuthenticationOptionsEMail"), LocalizableAttribute(false), DefaultValue(""), NotifyParentProperty(true)]
		public override string EMail {
			get { return stateManager.GetPropertyValue<string>("EMail", String.Empty); }
			set { stateManager.SetPropertyValue<string>("EMail", String.Empty, value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("AuthenticationOptionsGroup"), LocalizableAttribute(false), DefaultValue(""), NotifyParentProperty(true)]
		public override string Group {
			get { return stateManager.GetPropertyValue<string>("Group", String.Empty); }
			set { stateManager.SetPropertyValue<string>("Group", String.Empty, value); }
		}
		/// <summary>
		/// Hidden from the property grid, IntelliSense and designer serialization, unlike the other
		/// three strings, yet it is still stored in the manager and copied by Assign like them.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override string Password {
			get { return stateManager.GetPropertyValue<string>("Password", String.Empty); }
			set { stateManager.SetPropertyValue<string>("Password", String.Empty, value); }
		}
		[DevExpressXtraRichEditLocalizedDescription("AuthenticationOptionsUserName"), LocalizableAttribute(false), DefaultValue(""), NotifyParentProperty(true)]
		public override string UserName {
			get { return stateManager.GetPropertyValue<string>("UserName", String.Empty); }
			set { stateManager.SetPropertyValue<string>("UserName", String.Empty, value); }
		}

		public override void Assign(BaseOptions options) {
			base.Assign(options);
			ASPxRichEditAuthenticationSettings authenticationSettings = options as ASPxRichEditAuthenticationSettings;
			if (authenticationSettings != null) {
				EMail = authenticationSettings.EMail;
				Group = authenticationSettings.Group;
				Password = authenticationSettings.Password;
				UserName = authenticationSettings.UserName;
			}
		}
	}
}
