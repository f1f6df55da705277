/*
 * Exposes the client-side event handlers of the rich editor as string properties for markup and
 * the designer. Each property reads and writes its handler through GetEventHandler and
 * SetEventHandler under a key equal to its own name. AddEventNames lists the same names after the
 * base class's names, and every property declared here has a matching entry there.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;

namespace DevExpress.Web.ASPxRichEdit {
	#region RichEditClientSideEvents
	/// <summary>
	/// The class declares no fields; every handler value lives behind the keyed GetEventHandler and
	/// SetEventHandler calls.
	/// </summary>
	public class RichEditClientSideEvents : CallbackClientSideEventsBase {
		/// <summary>
		/// Serves as the event handler for the CustomCommandExecuted event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsCustomCommandExecuted")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string CustomCommandExecuted {
			// Getter and setter must use the identical key; a mismatch would make a handler stored
			// by the setter unreachable through the getter.
			get { return GetEventHandler("CustomCommandExecuted"); }
			// The handler text is passed on as given, with no checks in this class.
			set { SetEventHandler("CustomCommandExecuted", value); }
		}
		/// <summary>
		/// Serves as the event handler for the BeginSynchronization event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsBeginSynchronization")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string BeginSynchronization {
			// BeginSynchronization and EndSynchronization follow CustomCommandExecuted both here
			// and in AddEventNames.
			get { return GetEventHandler("BeginSynchronization"); }
			set { SetEventHandler("BeginSynchronization", value); }
		}
		/// <summary>
		/// Serves as the event handler for the EndSynchronization event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsEndSynchronization")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string EndSynchronization {
			// Its key also appears in AddEventNames, right after BeginSynchronization, in the same
			// order as the declarations.
			get { return GetEventHandler("EndSynchronization"); }
			set { SetEventHandler("EndSynchronization", value); }
		}
		/// <summary>
		/// Serves as the event handler for the DocumentChanged event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsDocumentChanged")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string DocumentChanged {
			// Declared before DocumentLoaded, yet AddEventNames adds it after DocumentLoaded; only
			// the key string ties a property to its list entry.
			get { return GetEventHandler("DocumentChanged"); }
			set { SetEventHandler("DocumentChanged", value); }
		}
		/// <summary>
		/// Serves as the event handler for the DocumentLoaded event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsDocumentLoaded")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string DocumentLoaded {
			// Each description key here joins the RichEditClientSideEvents prefix to the property
			// name, for example RichEditClientSideEventsDocumentLoaded for this property.
			get { return GetEventHandler("DocumentLoaded"); }
			set { SetEventHandler("DocumentLoaded", value); }
		}
		/// <summary>
		/// Serves as the event handler for the ActiveSubDocumentChanged event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsActiveSubDocumentChanged")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string ActiveSubDocumentChanged {
			// Its key matches the sixth name added in AddEventNames, the same position it has
			// among the declarations.
			get { return GetEventHandler("ActiveSubDocumentChanged"); }
			set { SetEventHandler("ActiveSubDocumentChanged", value); }
		}
		/// <summary>
		/// Serves as the event handler for the PointerDown event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsPointerDown")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string PointerDown {
			// PointerDown and PointerUp sit next to each other both in the declarations and in
			// AddEventNames.
			get { return GetEventHandler("PointerDown"); }
			set { SetEventHandler("PointerDown", value); }
		}
		/// <summary>
		/// Serves as the event handler for the PointerUp event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsPointerUp")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string PointerUp {
			// In AddEventNames this name is followed by PopupMenuShowing and HyperlinkClick, which
			// are declared further down in this class.
			get { return GetEventHandler("PointerUp"); }
			set { SetEventHandler("PointerUp", value); }
		}
		/// <summary>
		/// Serves as the event handler for the KeyDown event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsKeyDown")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string KeyDown {
			// KeyDown and KeyUp are added after HyperlinkClick in AddEventNames, although they are
			// declared before it here.
			get { return GetEventHandler("KeyDown"); }
			set { SetEventHandler("KeyDown", value); }
		}
		/// <summary>
		/// Serves as the event handler for the KeyUp event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsKeyUp")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string KeyUp {
			// Like every property here, the key string is written out twice, once in the getter
			// and once in the setter, and again in AddEventNames.
			get { return GetEventHandler("KeyUp"); }
			set { SetEventHandler("KeyUp", value); }
		}
		/// <summary>
		/// Serves as the event handler for the ContentInserted event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsContentInserted")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string ContentInserted {
			// ContentInserted and ContentRemoved keep the same relative order in the declarations
			// and in AddEventNames.
			get { return GetEventHandler("ContentInserted"); }
			set { SetEventHandler("ContentInserted", value); }
		}
		/// <summary>
		/// Serves as the event handler for the ContentRemoved event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsContentRemoved")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string ContentRemoved {
			// Its setter uses the same key as its getter, so a stored handler can be read back by
			// the same name.
			get { return GetEventHandler("ContentRemoved"); }
			set { SetEventHandler("ContentRemoved", value); }
		}
		/// <summary>
		/// Serves as the event handler for the CharacterPropertiesChanged event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsCharacterPropertiesChanged")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string CharacterPropertiesChanged {
			// CharacterPropertiesChanged and ParagraphPropertiesChanged are adjacent both here and
			// in AddEventNames.
			get { return GetEventHandler("CharacterPropertiesChanged"); }
			set { SetEventHandler("CharacterPropertiesChanged", value); }
		}
		/// <summary>
		/// Serves as the event handler for the ParagraphPropertiesChanged event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsParagraphPropertiesChanged")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string ParagraphPropertiesChanged {
			// In AddEventNames this name comes just before SelectionChanged, although
			// PopupMenuShowing and HyperlinkClick are declared between them here.
			get { return GetEventHandler("ParagraphPropertiesChanged"); }
			set { SetEventHandler("ParagraphPropertiesChanged", value); }
		}
		/// <summary>
		/// Serves as the event handler for the PopupMenuShowing event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsPopupMenuShowing")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string PopupMenuShowing {
			// Declared after ParagraphPropertiesChanged, yet AddEventNames adds it much earlier,
			// right after PointerUp.
			get { return GetEventHandler("PopupMenuShowing"); }
			set { SetEventHandler("PopupMenuShowing", value); }
		}
		/// <summary>
		/// Serves as the event handler for the HyperlinkClick event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsHyperlinkClick")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string HyperlinkClick {
			// The attribute set matches every other property: not localizable, notifying its
			// parent property, with the same designer editor type.
			get { return GetEventHandler("HyperlinkClick"); }
			set { SetEventHandler("HyperlinkClick", value); }
		}
		/// <summary>
		/// Serves as the event handler for the SelectionChanged event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsSelectionChanged")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string SelectionChanged {
			// SelectionChanged is declared in the same position relative to the focus events as it
			// is added in AddEventNames, just before GotFocus.
			get { return GetEventHandler("SelectionChanged"); }
			set { SetEventHandler("SelectionChanged", value); }
		}
		/// <summary>
		/// Serves as the event handler for the GotFocus event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsGotFocus")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string GotFocus {
			// GotFocus and LostFocus end both the declarations and AddEventNames, in the same
			// order.
			get { return GetEventHandler("GotFocus"); }
			set { SetEventHandler("GotFocus", value); }
		}
		/// <summary>
		/// Serves as the event handler for the LostFocus event.
		/// </summary>
		[Localizable(false), NotifyParentProperty(true), DefaultValue("")]
		[DevExpressWebASPxRichEditLocalizedDescription("RichEditClientSideEventsLostFocus")]
		[Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.2.Design, Version=17.2.10.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(System.Drawing.Design.UITypeEditor))]
		public string LostFocus {
			// LostFocus is the last of the nineteen event properties declared here.
			get { return GetEventHandler("LostFocus"); }
			set { SetEventHandler("LostFocus", value); }
		}
		/// <summary>
		/// Adds all nineteen names declared in this class to the list the caller passes in.
		/// </summary>
		protected override void AddEventNames(List<string> names) {
			// Runs first, so any names the base class contributes come before the ones added here.
			base.AddEventNames(names);
			// Each string must equal the key its property uses in GetEventHandler and
			// SetEventHandler.
			names.Add("CustomCommandExecuted");
			names.Add("BeginSynchronization");
			names.Add("EndSynchronization");
			// DocumentLoaded is added before DocumentChanged, the reverse of their declaration
			// order.
			names.Add("DocumentLoaded");
			names.Add("DocumentChanged");
			names.Add("ActiveSubDocumentChanged");
			names.Add("PointerDown");
			names.Add("PointerUp");
			// PopupMenuShowing and HyperlinkClick are added here, ahead of the keyboard events,
			// unlike their declaration order.
			names.Add("PopupMenuShowing");
			names.Add("HyperlinkClick");
			names.Add("KeyDown");
			names.Add("KeyUp");
			names.Add("ContentInserted");
			names.Add("ContentRemoved");
			names.Add("CharacterPropertiesChanged");
			names.Add("ParagraphPropertiesChanged");
			names.Add("SelectionChanged");
			names.Add("GotFocus");
			// LostFocus closes the list, as it closes the declarations.
			names.Add("LostFocus");
		}
	}
	#endregion
}
