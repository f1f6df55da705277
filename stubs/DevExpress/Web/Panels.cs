// Stand-in for DevExpress.Web containers (ContentControl, PanelContent, ASPxPanel, ASPxRoundPanel, ASPxCallbackPanel with CallbackEventArgsBase) and ASPxValidationSummary: <div>s around their child controls.
using System;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace DevExpress.Web
{
    // A <div> holding the controls written inside it.
    [ParseChildren(false), PersistChildren(true)]
    public class ContentControl : WebControl
    {
        public ContentControl() : base(HtmlTextWriterTag.Div) { }
    }

    public class PanelContent : ContentControl { }

    // Markup: the content goes straight inside the panel tag; a <dx:PanelContent runat="server">
    // may wrap it (its ID then names a page field).
    [ParseChildren(false), PersistChildren(true)]
    public class ASPxPanel : ASPxWebControl { }

    // A panel with a header line; Collapsed hides the content (it is still rendered and posted).
    // With ShowCollapseButton the header carries a postback link that toggles Collapsed.
    public class ASPxRoundPanel : ASPxPanel, IPostBackEventHandler
    {
        public string HeaderText
        {
            get { return (string)ViewState["HeaderText"] ?? ""; }
            set { ViewState["HeaderText"] = value; }
        }

        public bool Collapsed
        {
            get { object o = ViewState["Collapsed"]; return o != null && (bool)o; }
            set { ViewState["Collapsed"] = value; }
        }

        public bool ShowCollapseButton
        {
            get { object o = ViewState["ShowCollapseButton"]; return o != null && (bool)o; }
            set { ViewState["ShowCollapseButton"] = value; }
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            if (ShowCollapseButton) RequirePostBackScript();
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "dxrpHeader");
            writer.RenderBeginTag(HtmlTextWriterTag.Div);
            if (ShowCollapseButton)
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(this, "toggle"));
                writer.RenderBeginTag(HtmlTextWriterTag.A);
                writer.Write(Collapsed ? "[+]" : "[&minus;]");
                writer.RenderEndTag();
                writer.Write(" ");
            }
            writer.WriteEncodedText(HeaderText);
            writer.RenderEndTag();
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "dxrpContent");
            if (Collapsed) writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none");
            writer.RenderBeginTag(HtmlTextWriterTag.Div);
            base.RenderContents(writer);
            writer.RenderEndTag();
        }

        void IPostBackEventHandler.RaisePostBackEvent(string eventArgument)
        {
            if (eventArgument == "toggle") Collapsed = !Collapsed;
        }
    }

    public class CallbackEventArgsBase : EventArgs
    {
        public CallbackEventArgsBase(string parameter) { Parameter = parameter; }
        public string Parameter { get; private set; }
    }

    public delegate void CallbackEventHandlerBase(object sender, CallbackEventArgsBase e);

    // Callbacks are postbacks: __doPostBack('<UniqueID>', parameter) raises Callback with that
    // Parameter; the page then renders again.
    public class ASPxCallbackPanel : ASPxPanel, IPostBackEventHandler
    {
        private static readonly object CallbackKey = new object();

        public event CallbackEventHandlerBase Callback
        {
            add { Events.AddHandler(CallbackKey, value); }
            remove { Events.RemoveHandler(CallbackKey, value); }
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            RequirePostBackScript();
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            RenderCallbackError(writer);
            base.RenderContents(writer);
        }

        void IPostBackEventHandler.RaisePostBackEvent(string eventArgument)
        {
            CallbackEventHandlerBase handler = (CallbackEventHandlerBase)Events[CallbackKey];
            if (handler != null) handler(this, new CallbackEventArgsBase(eventArgument ?? ""));
        }
    }

    // Lists the error messages of the page's failed validators (of ValidationGroup).
    public class ASPxValidationSummary : ASPxWebControl
    {
        public string ValidationGroup
        {
            get { return (string)ViewState["ValidationGroup"] ?? ""; }
            set { ViewState["ValidationGroup"] = value; }
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            if (Page == null) return;
            bool any = false;
            foreach (IValidator v in Page.GetValidators(ValidationGroup))
            {
                if (v.IsValid || string.IsNullOrEmpty(v.ErrorMessage)) continue;
                if (!any) { writer.RenderBeginTag(HtmlTextWriterTag.Ul); any = true; }
                writer.RenderBeginTag(HtmlTextWriterTag.Li);
                writer.WriteEncodedText(v.ErrorMessage);
                writer.RenderEndTag();
            }
            if (any) writer.RenderEndTag();
        }
    }
}
