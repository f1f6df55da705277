/*
 * Holds the client-side JavaScript handlers of the rich edit control as string properties, one per
 * client event, added to the callback events that CallbackClientSideEventsBase already provides.
 * Each property reads and writes its handler through GetEventHandler and SetEventHandler, under a
 * key that equals its own name, so the values are kept in the base class and not in fields here.
 * AddEventNames adds the same 22 keys to the inherited name list, after the base names. A value
 * may be a function name or inline script, and the empty string is the declared default for each
 * one.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using DevExpress.Web;
using DevExpress.Web.Internal;

namespace DevExpress.Web.ASPxRichEdit {
	#region RichEditClientSideEvents	
	/// <summary>
	/// The class adds no fields and no constructor. Every property is a thin wrapper over the base
	/// storage, so a new event needs three things: a property, its key string, and a matching entry
	/// in AddEventNames. The string must be spelled the same way in all three places.
	/// </summary>
	public class RichEditClientSideEvents : CallbackClientSideEventsBase {
		/// <summary>
		/// DefaultValue("") marks an empty handler as the default for designers and serializers.
		/// NotifyParentProperty(true) reports a change here as a change to the parent property that
		/// holds this object. Localizable(false) keeps the script out of resource localization. The
		/// same set of attributes repeats on every property below.
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle the client ASPxClientRichEdit.CustomCommandExecuted event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string CustomCommandExecuted {
			// Returns whatever is stored under "CustomCommandExecuted". What an unset key yields
			// is decided by the base class, not here.
			get { return GetEventHandler("CustomCommandExecuted"); }
			// Stores the value under the same literal the getter reads. If the two strings
			// differed, a value that was set would never be read back.
			set { SetEventHandler("CustomCommandExecuted", value); }
		}
	
		/// <summary>
		/// BeginSynchronization and EndSynchronization are separate keys. A page may set one
		/// handler without the other, and nothing here checks that both are present.
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle the client ASPxClientRichEdit.BeginSynchronization event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string BeginSynchronization {
			get { return GetEventHandler("BeginSynchronization"); }
			set { SetEventHandler("BeginSynchronization", value); }
		}

		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle the client ASPxClientRichEdit.EndSynchronization event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string EndSynchronization {
			// Uses the key "EndSynchronization", which AddEventNames also lists.
			get { return GetEventHandler("EndSynchronization"); }
			set { SetEventHandler("EndSynchronization", value); }
		}

		/// <summary>
		/// DocumentChanged is declared here before DocumentLoaded and DocumentFormatted, but
		/// AddEventNames adds it after them. The order of the properties and the order of the name
		/// list do not depend on each other.
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle the client ASPxClientRichEdit.DocumentChanged event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string DocumentChanged {
			get { return GetEventHandler("DocumentChanged"); }
			set { SetEventHandler("DocumentChanged", value); }
		}

		/// <summary>
		/// The value is stored as given. Nothing here checks that it is a valid function name or
		/// script.
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.DocumentLoaded event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string DocumentLoaded {
			get { return GetEventHandler("DocumentLoaded"); }
			set { SetEventHandler("DocumentLoaded", value); }
		}

		/// <summary>
		/// The getter and setter share the literal "DocumentFormatted". Renaming the property does
		/// not rename the key, so both literals and the AddEventNames entry must be edited
		/// together.
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle the client ASPxClientRichEdit.DocumentFormatted event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string DocumentFormatted {
			get { return GetEventHandler("DocumentFormatted"); }
			set { SetEventHandler("DocumentFormatted", value); }
		}
	
		/// <summary>
		/// Same pattern as the properties above, keyed by "ActiveSubDocumentChanged".
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle the client ASPxClientRichEdit.ActiveSubDocumentChanged event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string ActiveSubDocumentChanged {
			get { return GetEventHandler("ActiveSubDocumentChanged"); }
			set { SetEventHandler("ActiveSubDocumentChanged", value); }
		}

		/// <summary>
		/// PointerDown and PointerUp are independent entries. Setting the down handler leaves the
		/// up handler at its empty default.
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.PointerDown event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string PointerDown {
			get { return GetEventHandler("PointerDown"); }
			set { SetEventHandler("PointerDown", value); }
		}

		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.PointerUp> event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string PointerUp {
			get { return GetEventHandler("PointerUp"); }
			set { SetEventHandler("PointerUp", value); }
		}

		/// <summary>
		/// KeyDown and KeyUp follow the same pairing as the pointer handlers. Each has its own key
		/// and its own entry in AddEventNames.
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.KeyDown event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string KeyDown {
			get { return GetEventHandler("KeyDown"); }
			set { SetEventHandler("KeyDown", value); }
		}

		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.KeyUp event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string KeyUp {
			get { return GetEventHandler("KeyUp"); }
			set { SetEventHandler("KeyUp", value); }
		}
		/// <summary>
		/// ContentInserted and ContentRemoved are stored separately, so a handler for insertions is
		/// not applied to removals.
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.ContentInserted event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string ContentInserted {
			get { return GetEventHandler("ContentInserted"); }
			set { SetEventHandler("ContentInserted", value); }
		}

		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.ContentRemoved event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string ContentRemoved {
			get { return GetEventHandler("ContentRemoved"); }
			set { SetEventHandler("ContentRemoved", value); }
		}

		/// <summary>
		/// CharacterPropertiesChanged and ParagraphPropertiesChanged each use their full property
		/// name as the key. They are listed next to each other in AddEventNames.
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.CharacterPropertiesChanged event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string CharacterPropertiesChanged {
			get { return GetEventHandler("CharacterPropertiesChanged"); }
			set { SetEventHandler("CharacterPropertiesChanged", value); }
		}

		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.ParagraphPropertiesChanged event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string ParagraphPropertiesChanged {
			get { return GetEventHandler("ParagraphPropertiesChanged"); }
			set { SetEventHandler("ParagraphPropertiesChanged", value); }
		}

		/// <summary>
		/// AutoCorrect and PopupMenuShowing put the opening brace on its own line. This changes
		/// nothing: they use the same get/set pattern and the same attributes as the rest.
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.AutoCorrect event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string AutoCorrect
		{
			get { return GetEventHandler("AutoCorrect"); }
			set { SetEventHandler("AutoCorrect", value); }
		}

		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.PopupMenuShowing event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string PopupMenuShowing
		{
			get { return GetEventHandler("PopupMenuShowing"); }
			set { SetEventHandler("PopupMenuShowing", value); }
		}

		/// <summary>
		/// HyperlinkClick appears in AddEventNames between PopupMenuShowing and KeyDown, not in the
		/// order in which the properties are declared.
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.HyperlinkClick event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string HyperlinkClick {
			get { return GetEventHandler("HyperlinkClick"); }
			set { SetEventHandler("HyperlinkClick", value); }
		}

		/// <summary>
		/// Same pattern, keyed by "SelectionChanged".
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.SelectionChanged event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string SelectionChanged {
			get { return GetEventHandler("SelectionChanged"); }
			set { SetEventHandler("SelectionChanged", value); }
		}

		/// <summary>
		/// GotFocus and LostFocus are separate keys, so either one can be set alone.
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.GotFocus event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string GotFocus {
			get { return GetEventHandler("GotFocus"); }
			set { SetEventHandler("GotFocus", value); }
		}

		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Gets or sets the name of the JavaScript function or the entire code which will handle a web control’s client ASPxClientRichEdit.LostFocus event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string LostFocus {
			get { return GetEventHandler("LostFocus"); }
			set { SetEventHandler("LostFocus", value); }
		}
		/// <summary>
		/// The last property declared. Its key, "FloatingObjectMoved", is also the last name added
		/// in AddEventNames.
		/// </summary>
		[
		DefaultValue(""),
		NotifyParentProperty(true),
		Description("Specifies the name of the JavaScript function or the entire code which will handle the client ASPxClientRichEdit.FloatingObjectMoved event."),
		Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v19.2.Design, Version=19.2.15.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", "System.Drawing.Design.UITypeEditor,System.Drawing"),
		Localizable(false)
		]
		public string FloatingObjectMoved {
			get { return GetEventHandler("FloatingObjectMoved"); }
			set { SetEventHandler("FloatingObjectMoved", value); }
		}

		/// <summary>
		/// Builds the full list of event names by extending the list the base class fills in.
		/// </summary>
		protected override void AddEventNames(List<string> names) {
			// Calling the base first keeps the inherited callback event names ahead of the rich
			// edit names. Without this call, those inherited names would not be added.
			base.AddEventNames(names);
			// Each Add uses the same literal that its property passes to GetEventHandler. A
			// List<string> does not reject duplicates, so a name added twice would appear twice.
			names.Add("CustomCommandExecuted");
			names.Add("BeginSynchronization"); 
			names.Add("EndSynchronization");
			names.Add("DocumentLoaded");
			names.Add("DocumentFormatted");
			names.Add("DocumentChanged");
			names.Add("ActiveSubDocumentChanged");
			names.Add("PointerDown");
			names.Add("PointerUp");
			names.Add("PopupMenuShowing");
			names.Add("HyperlinkClick");
			names.Add("KeyDown");
			names.Add("KeyUp");
			names.Add("ContentInserted");
			names.Add("ContentRemoved");
			names.Add("CharacterPropertiesChanged");
			names.Add("ParagraphPropertiesChanged");
			names.Add("AutoCorrect");
			names.Add("SelectionChanged");
			names.Add("GotFocus");
			names.Add("LostFocus");
			names.Add("FloatingObjectMoved");
		}
	}
	#endregion	
}
