// Stand-in for DevExpress.Web ASPxPageControl, TabPage and their collections: tab headers as postback links, every tab's content rendered (inactive ones hidden) so all inputs post back.
using System;
using System.Globalization;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace DevExpress.Web
{
    // Markup:
    //   <dx:ASPxPageControl ID="ASPxPageControl1" runat="server" ActiveTabIndex="0">
    //     <TabPages>
    //       <dx:TabPage Text="General">
    //         <ContentCollection>
    //           <dx:ContentControl ID="ContentControl1" runat="server"> ...controls... </dx:ContentControl>
    //         </ContentCollection>
    //       </dx:TabPage>
    //     </TabPages>
    //   </dx:ASPxPageControl>
    // The content controls become children of the page control (which is not a naming container),
    // so the controls inside them keep their plain IDs and page fields.
    public class ASPxPageControl : ASPxWebControl, IPostBackEventHandler
    {
        private readonly TabPageCollection _tabPages;

        public ASPxPageControl() { _tabPages = new TabPageCollection(this); }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public TabPageCollection TabPages { get { return _tabPages; } }

        public int ActiveTabIndex
        {
            get { object o = ViewState["ActiveTabIndex"]; return o == null ? 0 : (int)o; }
            set { ViewState["ActiveTabIndex"] = value; }
        }

        internal void Attach(ContentControl content)
        {
            if (!Controls.Contains(content)) Controls.Add(content);
        }

        // Content of tabs with Visible = False is neither rendered nor posted.
        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            foreach (TabPage tab in _tabPages)
                foreach (ContentControl c in tab.ContentCollection) c.Visible = tab.Visible;
            RequirePostBackScript();
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "dxtcTabs");
            writer.RenderBeginTag(HtmlTextWriterTag.Div);
            for (int i = 0; i < _tabPages.Count; i++)
            {
                TabPage tab = _tabPages[i];
                if (!tab.Visible || !tab.ClientVisible) continue;
                bool active = i == ActiveTabIndex;
                writer.AddAttribute(HtmlTextWriterAttribute.Class, active ? "dxtcTab dxtcActiveTab" : "dxtcTab");
                if (active || !tab.Enabled) writer.RenderBeginTag(HtmlTextWriterTag.Span);
                else
                {
                    // Here every click on a tab header posts back. DevExpress's page control
                    // switches tabs on the client unless its AutoPostBack is set.
                    writer.AddAttribute(HtmlTextWriterAttribute.Href,
                        Page.ClientScript.GetPostBackClientHyperlink(this, i.ToString(CultureInfo.InvariantCulture)));
                    writer.RenderBeginTag(HtmlTextWriterTag.A);
                }
                writer.WriteEncodedText(tab.Text);
                writer.RenderEndTag();
                writer.Write(" ");
            }
            writer.RenderEndTag();
            for (int i = 0; i < _tabPages.Count; i++)
            {
                TabPage tab = _tabPages[i];
                if (!tab.Visible) continue;
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "dxtcContent");
                if (i != ActiveTabIndex) writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none");
                writer.RenderBeginTag(HtmlTextWriterTag.Div);
                foreach (ContentControl c in tab.ContentCollection) c.RenderControl(writer);
                writer.RenderEndTag();
            }
        }

        /// <summary>
        /// Only ActiveTabIndex changes here. DevExpress's page control also raises its
        /// ActiveTabChanging and ActiveTabChanged server events, which this stub does not have.
        /// </summary>
        void IPostBackEventHandler.RaisePostBackEvent(string eventArgument)
        {
            int i;
            if (int.TryParse(eventArgument, NumberStyles.Integer, CultureInfo.InvariantCulture, out i) && i >= 0 && i < _tabPages.Count && _tabPages[i].Enabled)
                ActiveTabIndex = i;
        }

        protected override void TrackViewState()
        {
            base.TrackViewState();
            foreach (IStateManager tab in _tabPages) tab.TrackViewState();
        }

        protected override object SaveViewState()
        {
            object[] tabs = _tabPages.Select(t => ((IStateManager)t).SaveViewState()).ToArray();
            return new object[] { base.SaveViewState(), tabs };
        }

        protected override void LoadViewState(object savedState)
        {
            object[] pair = savedState as object[];
            if (pair == null) { base.LoadViewState(savedState); return; }
            base.LoadViewState(pair[0]);
            object[] tabs = (object[])pair[1];
            for (int i = 0; i < tabs.Length && i < _tabPages.Count; i++)
                if (tabs[i] != null) ((IStateManager)_tabPages[i]).LoadViewState(tabs[i]);
        }
    }

    [ParseChildren(true)]
    public class TabPage : IStateManager
    {
        private readonly StateBag _state = new StateBag();
        private readonly ContentControlCollection _content;

        public TabPage() { _content = new ContentControlCollection(this); }
        public TabPage(string text) : this() { Text = text; }

        internal ASPxPageControl Owner { get; set; }

        public string Text
        {
            get { return (string)_state["Text"] ?? ""; }
            set { _state["Text"] = value; }
        }

        public string Name
        {
            get { return (string)_state["Name"] ?? ""; }
            set { _state["Name"] = value; }
        }

        // False: neither the tab nor its content is rendered.
        public bool Visible
        {
            get { object o = _state["Visible"]; return o == null || (bool)o; }
            set { _state["Visible"] = value; }
        }

        // False: the tab header is hidden; the content is still rendered (hidden) and posted.
        public bool ClientVisible
        {
            get { object o = _state["ClientVisible"]; return o == null || (bool)o; }
            set { _state["ClientVisible"] = value; }
        }

        // False: the tab header cannot be clicked.
        public bool Enabled
        {
            get { object o = _state["Enabled"]; return o == null || (bool)o; }
            set { _state["Enabled"] = value; }
        }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public ContentControlCollection ContentCollection { get { return _content; } }

        // The controls of the tab's (first) content control.
        public ControlCollection Controls
        {
            get
            {
                if (_content.Count == 0) _content.Add(new ContentControl());
                return _content[0].Controls;
            }
        }

        bool IStateManager.IsTrackingViewState { get { return ((IStateManager)_state).IsTrackingViewState; } }
        void IStateManager.TrackViewState() { ((IStateManager)_state).TrackViewState(); }
        object IStateManager.SaveViewState() { return ((IStateManager)_state).SaveViewState(); }
        void IStateManager.LoadViewState(object state) { ((IStateManager)_state).LoadViewState(state); }
    }

    public class TabPageCollection : System.Collections.ObjectModel.Collection<TabPage>
    {
        private readonly ASPxPageControl _owner;

        public TabPageCollection(ASPxPageControl owner) { _owner = owner; }

        public TabPage Add(string text)
        {
            TabPage tab = new TabPage(text);
            Add(tab);
            return tab;
        }

        protected override void InsertItem(int index, TabPage item)
        {
            base.InsertItem(index, item);
            item.Owner = _owner;
            foreach (ContentControl c in item.ContentCollection) _owner.Attach(c);
        }
    }

    public class ContentControlCollection : System.Collections.ObjectModel.Collection<ContentControl>
    {
        private readonly TabPage _tab;

        public ContentControlCollection(TabPage tab) { _tab = tab; }

        protected override void InsertItem(int index, ContentControl item)
        {
            base.InsertItem(index, item);
            if (_tab.Owner != null) _tab.Owner.Attach(item);
        }
    }
}
