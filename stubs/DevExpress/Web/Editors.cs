// Stand-in for DevExpress.Web editors (ASPxEdit, ASPxTextBox, ASPxMemo, ASPxLabel, ASPxButton, ASPxCheckBox, ASPxRadioButton, ASPxDateEdit, ASPxTimeEdit, ASPxSpinEdit): plain HTML inputs that post back their values.
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Globalization;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace DevExpress.Web
{
    public enum Display { None, Static, Dynamic }

    // How an editor shows its error text (used by the grid's edit row).
    public class ValidationSettings
    {
        /// <summary>
        /// DevExpress's ValidationSettings also holds RequiredField, ErrorText and other rules, and
        /// the editor validates itself; this stub keeps only Display, so checks must come from
        /// separate ASP.NET validators.
        /// </summary>
        public Display Display { get; set; } = Display.Dynamic;
    }

    // An editor: a <span> (ClientID) around the HTML input named with UniqueID. Validators
    // (asp:RequiredFieldValidator ...) read Value (Text for text editors).
    [ValidationProperty("Value")]
    public abstract class ASPxEdit : ASPxWebControl, IPostBackDataHandler
    {
        private readonly ValidationSettings _validation = new ValidationSettings();

        protected ASPxEdit() : base(HtmlTextWriterTag.Span) { }

        public virtual object Value { get; set; }

        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ValidationSettings ValidationSettings { get { return _validation; } }

        // False renders the input disabled; it then posts nothing and keeps its value.
        public bool ClientEnabled
        {
            get { object o = ViewState["ClientEnabled"]; return o == null || (bool)o; }
            set { ViewState["ClientEnabled"] = value; }
        }

        internal bool InputEnabled { get { return ClientEnabled && IsEnabledInTree(this); } }

        internal static bool IsEnabledInTree(Control c)
        {
            for (; c != null; c = c.Parent)
            {
                WebControl w = c as WebControl;
                if (w != null && !w.Enabled) return false;
            }
            return true;
        }

        internal string InputID { get { return ClientID + "_I"; } }

        protected void AddInputAttributes(HtmlTextWriter writer, string type, string name = null)
        {
            if (type != null) writer.AddAttribute(HtmlTextWriterAttribute.Type, type);
            writer.AddAttribute(HtmlTextWriterAttribute.Name, name ?? UniqueID);
            writer.AddAttribute(HtmlTextWriterAttribute.Id, InputID);
            if (!InputEnabled) writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled");
        }

        protected virtual bool LoadPostData(string postDataKey, NameValueCollection postCollection) { return false; }
        protected virtual void RaisePostDataChangedEvent() { }

        bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection) { return LoadPostData(postDataKey, postCollection); }
        void IPostBackDataHandler.RaisePostDataChangedEvent() { RaisePostDataChangedEvent(); }
    }

    [ValidationProperty("Text")]
    public abstract class ASPxTextEdit : ASPxEdit
    {
        public virtual string Text
        {
            get { return (string)ViewState["Text"] ?? ""; }
            set { ViewState["Text"] = value; }
        }

        public override object Value
        {
            get { return Text.Length == 0 ? null : Text; }
            set { Text = value == null ? "" : Convert.ToString(value, CultureInfo.CurrentCulture); }
        }

        protected override bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null || posted == Text) return false;
            Text = posted;
            return true;
        }
    }

    public class ASPxTextBox : ASPxTextEdit
    {
        public bool Password
        {
            get { object o = ViewState["Password"]; return o != null && (bool)o; }
            set { ViewState["Password"] = value; }
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            AddInputAttributes(writer, Password ? "password" : "text");
            if (!Password) writer.AddAttribute(HtmlTextWriterAttribute.Value, Text);
            writer.RenderBeginTag(HtmlTextWriterTag.Input);
            writer.RenderEndTag();
        }
    }

    public class ASPxMemo : ASPxTextEdit
    {
        public int Rows
        {
            get { object o = ViewState["Rows"]; return o == null ? 4 : (int)o; }
            set { ViewState["Rows"] = value; }
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            AddInputAttributes(writer, null);
            writer.AddAttribute(HtmlTextWriterAttribute.Rows, Rows.ToString(CultureInfo.InvariantCulture));
            writer.RenderBeginTag(HtmlTextWriterTag.Textarea);
            writer.WriteEncodedText(Text);
            writer.RenderEndTag();
        }
    }

    public class ASPxLabel : ASPxWebControl
    {
        public ASPxLabel() : base(HtmlTextWriterTag.Span) { }

        public string Text
        {
            get { return (string)ViewState["Text"] ?? ""; }
            set { ViewState["Text"] = value; }
        }

        // True (the default) writes Text HTML-encoded.
        public bool EncodeHtml
        {
            get { object o = ViewState["EncodeHtml"]; return o == null || (bool)o; }
            set { ViewState["EncodeHtml"] = value; }
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            if (EncodeHtml) writer.WriteEncodedText(Text); else writer.Write(Text);
        }
    }

    // A submit button (name = UniqueID); the click runs page validation first, like asp:Button.
    public class ASPxButton : ASPxWebControl, IPostBackEventHandler
    {
        private static readonly object ClickKey = new object();

        public ASPxButton() : base(HtmlTextWriterTag.Input) { }

        public string Text
        {
            get { return (string)ViewState["Text"] ?? ""; }
            set { ViewState["Text"] = value; }
        }

        public bool CausesValidation
        {
            get { object o = ViewState["CausesValidation"]; return o == null || (bool)o; }
            set { ViewState["CausesValidation"] = value; }
        }

        // False renders a plain button (type="button") that does not post back.
        public bool AutoPostBack
        {
            get { object o = ViewState["AutoPostBack"]; return o == null || (bool)o; }
            set { ViewState["AutoPostBack"] = value; }
        }

        private readonly ButtonClientSideEvents _clientSideEvents = new ButtonClientSideEvents();

        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ButtonClientSideEvents ClientSideEvents { get { return _clientSideEvents; } }

        public event EventHandler Click
        {
            add { Events.AddHandler(ClickKey, value); }
            remove { Events.RemoveHandler(ClickKey, value); }
        }

        // ClientSideEvents.Click, a script function(s, e), is called by the input's onclick with the input as s.
        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            base.AddAttributesToRender(writer);
            writer.AddAttribute(HtmlTextWriterAttribute.Type, AutoPostBack ? "submit" : "button");
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            writer.AddAttribute(HtmlTextWriterAttribute.Value, Text);
            // DevExpress passes an event-args object whose processOnServer can be set to false to
            // stop the postback; here e is an empty object and the function's result is ignored,
            // so a script handler cannot cancel the submit.
            if (ClientSideEvents.Click.Length > 0) writer.AddAttribute(HtmlTextWriterAttribute.Onclick, "(" + ClientSideEvents.Click + ")(this, {});");
        }

        protected override void RenderContents(HtmlTextWriter writer) { }

        void IPostBackEventHandler.RaisePostBackEvent(string eventArgument)
        {
            // Page.Validate() runs with no validation group, since this stub has no
            // ValidationGroup property as DevExpress's button does, so every validator on the page
            // takes part in a click.
            if (CausesValidation && Page != null) Page.Validate();
            EventHandler handler = (EventHandler)Events[ClickKey];
            if (handler != null) handler(this, EventArgs.Empty);
        }
    }

    public class ButtonClientSideEvents : ClientSideEventsBase
    {
        public string Click
        {
            get { return GetEventHandler("Click"); }
            set { SetEventHandler("Click", value); }
        }
    }

    public class ASPxCheckBox : ASPxEdit
    {
        public bool Checked
        {
            get { object o = ViewState["Checked"]; return o != null && (bool)o; }
            set { ViewState["Checked"] = value; }
        }

        public string Text
        {
            get { return (string)ViewState["Text"] ?? ""; }
            set { ViewState["Text"] = value; }
        }

        public override object Value
        {
            get { return Checked; }
            set { Checked = value != null && Convert.ToBoolean(value, CultureInfo.InvariantCulture); }
        }

        protected virtual string InputType { get { return "checkbox"; } }
        protected virtual string InputName { get { return UniqueID; } }

        // An unchecked box posts nothing, so the page is asked to call LoadPostData anyway.
        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            if (Page != null && InputEnabled) Page.RegisterRequiresPostBack(this);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            AddInputAttributes(writer, InputType, InputName);
            writer.AddAttribute(HtmlTextWriterAttribute.Value, UniqueID);
            if (Checked) writer.AddAttribute(HtmlTextWriterAttribute.Checked, "checked");
            writer.RenderBeginTag(HtmlTextWriterTag.Input);
            writer.RenderEndTag();
            if (Text.Length > 0)
            {
                writer.AddAttribute(HtmlTextWriterAttribute.For, InputID);
                writer.RenderBeginTag(HtmlTextWriterTag.Label);
                writer.WriteEncodedText(Text);
                writer.RenderEndTag();
            }
        }

        protected override bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            bool posted = postCollection[InputName] == UniqueID;
            if (posted == Checked) return false;
            Checked = posted;
            return true;
        }
    }

    // Radio buttons with the same GroupName (in one naming container) exclude each other.
    public class ASPxRadioButton : ASPxCheckBox
    {
        public string GroupName
        {
            get { return (string)ViewState["GroupName"] ?? ""; }
            set { ViewState["GroupName"] = value; }
        }

        protected override string InputType { get { return "radio"; } }

        protected override string InputName
        {
            get
            {
                if (GroupName.Length == 0) return UniqueID;
                Control nc = NamingContainer;
                return nc == null || nc is Page || string.IsNullOrEmpty(nc.UniqueID) ? GroupName : nc.UniqueID + IdSeparator + GroupName;
            }
        }
    }

    // <input type="date">; an empty box is DateTime.MinValue.
    public class ASPxDateEdit : ASPxEdit
    {
        public DateTime Date
        {
            get { object o = ViewState["Date"]; return o == null ? DateTime.MinValue : (DateTime)o; }
            set { ViewState["Date"] = value; }
        }

        public override object Value
        {
            get { return Date == DateTime.MinValue ? (object)null : Date; }
            set { Date = value == null || value is DBNull ? DateTime.MinValue : Convert.ToDateTime(value, CultureInfo.CurrentCulture); }
        }

        private const string Format = "yyyy-MM-dd";

        protected override void RenderContents(HtmlTextWriter writer)
        {
            AddInputAttributes(writer, "date");
            if (Date != DateTime.MinValue) writer.AddAttribute(HtmlTextWriterAttribute.Value, Date.ToString(Format, CultureInfo.InvariantCulture));
            writer.RenderBeginTag(HtmlTextWriterTag.Input);
            writer.RenderEndTag();
        }

        // A date-only box keeps the time of day the value had.
        protected override bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null) return false;
            DateTime d;
            if (posted.Trim().Length == 0) d = DateTime.MinValue;
            else if (!DateTime.TryParseExact(posted.Trim(), new[] { Format, "yyyy-MM-ddTHH:mm:ss" }, CultureInfo.InvariantCulture, DateTimeStyles.None, out d)
                     && !DateTime.TryParse(posted, CultureInfo.CurrentCulture, DateTimeStyles.None, out d)) return false;
            if (d != DateTime.MinValue && Date != DateTime.MinValue) d = d.Date + Date.TimeOfDay;
            if (d == Date) return false;
            Date = d;
            return true;
        }
    }

    // <input type="time">; the posted time replaces the time of day of DateTime.
    public class ASPxTimeEdit : ASPxEdit
    {
        public DateTime DateTime
        {
            get { object o = ViewState["DateTime"]; return o == null ? System.DateTime.MinValue : (DateTime)o; }
            set { ViewState["DateTime"] = value; }
        }

        public override object Value
        {
            get { return DateTime; }
            set { DateTime = value == null ? System.DateTime.MinValue : Convert.ToDateTime(value, CultureInfo.CurrentCulture); }
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            AddInputAttributes(writer, "time");
            writer.AddAttribute(HtmlTextWriterAttribute.Value, DateTime.ToString("HH:mm", CultureInfo.InvariantCulture));
            writer.RenderBeginTag(HtmlTextWriterTag.Input);
            writer.RenderEndTag();
        }

        protected override bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            TimeSpan t;
            if (posted == null || !TimeSpan.TryParse(posted.Trim(), CultureInfo.InvariantCulture, out t)) return false;
            DateTime d = DateTime.Date + t;
            if (d == DateTime) return false;
            DateTime = d;
            return true;
        }
    }

    // <input type="number">; Value is a Decimal (Nothing when empty), kept within MinValue..MaxValue when those differ.
    public class ASPxSpinEdit : ASPxEdit
    {
        public decimal MinValue
        {
            get { object o = ViewState["MinValue"]; return o == null ? 0m : (decimal)o; }
            set { ViewState["MinValue"] = value; }
        }

        public decimal MaxValue
        {
            get { object o = ViewState["MaxValue"]; return o == null ? 0m : (decimal)o; }
            set { ViewState["MaxValue"] = value; }
        }

        public override object Value
        {
            get { return ViewState["Value"]; }
            set
            {
                if (value == null || value is DBNull || (value is string && ((string)value).Trim().Length == 0)) { ViewState["Value"] = null; return; }
                decimal d = value is string ? decimal.Parse((string)value, NumberStyles.Number, CultureInfo.CurrentCulture)
                                            : Convert.ToDecimal(value, CultureInfo.CurrentCulture);
                if (MaxValue > MinValue) d = Math.Min(MaxValue, Math.Max(MinValue, d));
                ViewState["Value"] = d;
            }
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            AddInputAttributes(writer, "number");
            writer.AddAttribute("step", "any");
            if (MaxValue > MinValue)
            {
                writer.AddAttribute("min", MinValue.ToString(CultureInfo.InvariantCulture));
                writer.AddAttribute("max", MaxValue.ToString(CultureInfo.InvariantCulture));
            }
            object v = Value;
            if (v != null) writer.AddAttribute(HtmlTextWriterAttribute.Value, ((decimal)v).ToString(CultureInfo.InvariantCulture));
            writer.RenderBeginTag(HtmlTextWriterTag.Input);
            writer.RenderEndTag();
        }

        protected override bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null) return false;
            object before = Value;
            decimal d;
            if (posted.Trim().Length == 0) Value = null;
            else if (decimal.TryParse(posted.Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, out d)) Value = d;
            return !Equals(before, Value);
        }
    }
}
