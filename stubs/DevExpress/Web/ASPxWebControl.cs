// Stand-in for DevExpress.Web ASPxWebControl (base of the controls; static RedirectOnCallback, SetCallbackErrorMessage, GlobalTheme) and the data-source helper the data-bound controls share.
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace DevExpress.Web
{
    public class ASPxWebControl : WebControl
    {
        private const string CallbackErrorKey = "DevExpress.Web.CallbackErrorMessage";

        public ASPxWebControl() : base(HtmlTextWriterTag.Div) { }
        protected ASPxWebControl(HtmlTextWriterTag tag) : base(tag) { }

        // Theme name for the whole site; kept for the application's lifetime.
        public static string GlobalTheme { get; set; }

        // Callbacks are plain postbacks here, so this is Response.Redirect (ends the response).
        public static void RedirectOnCallback(string url)
        {
            HttpContext.Current.Response.Redirect(url, true);
        }

        // Keeps the message for this request; grids and callback panels show it when not empty.
        public static void SetCallbackErrorMessage(string message)
        {
            HttpContext.Current.Items[CallbackErrorKey] = message;
        }

        internal static string CallbackErrorMessage
        {
            get { return HttpContext.Current == null ? null : HttpContext.Current.Items[CallbackErrorKey] as string; }
        }

        // False renders the control hidden (display:none); it still posts its values.
        public bool ClientVisible
        {
            get { object o = ViewState["ClientVisible"]; return o == null || (bool)o; }
            set { ViewState["ClientVisible"] = value; }
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            base.AddAttributesToRender(writer);
            if (!ClientVisible) writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none");
        }

        // Registers ASP.NET's __doPostBack script for controls with postback links.
        internal void RequirePostBackScript()
        {
            if (Page != null) Page.ClientScript.GetPostBackEventReference(this, "");
        }

        internal void RenderCallbackError(HtmlTextWriter writer)
        {
            string message = CallbackErrorMessage;
            if (string.IsNullOrEmpty(message)) return;
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "dxCallbackError");
            writer.RenderBeginTag(HtmlTextWriterTag.Div);
            writer.WriteEncodedText(message);
            writer.RenderEndTag();
        }
    }

    // Resolves DataSource / DataSourceID into a list of data items.
    internal static class DataHelper
    {
        // Looks in the owner's naming container, then in each enclosing one (as DataSourceID does).
        public static IDataSource FindDataSource(Control owner, string id)
        {
            for (Control container = owner.NamingContainer; container != null; container = container.NamingContainer)
            {
                IDataSource found = container.FindControl(id) as IDataSource;
                if (found != null) return found;
            }
            throw new HttpException("The data source '" + id + "' of '" + owner.ID + "' was not found.");
        }

        public static IEnumerable Select(Control owner, string dataSourceID, string dataMember)
        {
            IEnumerable result = null;
            DataSourceView view = FindDataSource(owner, dataSourceID).GetView(dataMember ?? "");
            view.Select(DataSourceSelectArguments.Empty, data => result = data);
            return result;
        }

        public static DataSourceView View(Control owner, string dataSourceID, string dataMember)
        {
            return FindDataSource(owner, dataSourceID).GetView(dataMember ?? "");
        }

        // DataSet (first table or dataMember), DataTable, DataView, IListSource, IEnumerable.
        public static IEnumerable Items(object dataSource, string dataMember)
        {
            if (dataSource == null) return new object[0];
            DataSet ds = dataSource as DataSet;
            if (ds != null)
            {
                if (ds.Tables.Count == 0) return new object[0];
                DataTable t = string.IsNullOrEmpty(dataMember) ? ds.Tables[0] : ds.Tables[dataMember];
                return t.DefaultView;
            }
            IListSource ls = dataSource as IListSource;
            if (ls != null) return ls.GetList();
            IEnumerable e = dataSource as IEnumerable;
            if (e != null) return e;
            throw new HttpException("Data source of type " + dataSource.GetType().Name + " is not a list.");
        }

        // A field's value; DBNull becomes null. For objects a dotted name ("Report.FileName")
        // follows properties.
        public static object Eval(object item, string field)
        {
            if (item == null || string.IsNullOrEmpty(field)) return null;
            object v;
            DataRowView rv = item as DataRowView;
            DataRow row = rv != null ? rv.Row : item as DataRow;
            if (row != null) v = row.Table.Columns.Contains(field) ? row[field] : null;
            else
            {
                v = item;
                foreach (string part in field.Split('.'))
                {
                    PropertyDescriptor p = v == null ? null : TypeDescriptor.GetProperties(v).Find(part, true);
                    v = p == null ? null : p.GetValue(v);
                }
            }
            return v is DBNull ? null : v;
        }

        // A value that view state can hold as it is; other objects are kept as their text.
        public static object Storable(object value)
        {
            if (value == null || value is string || value is DateTime || value is decimal || value is Guid
                || value is TimeSpan || value.GetType().IsPrimitive || value.GetType().IsEnum) return value;
            return Convert.ToString(value, System.Globalization.CultureInfo.CurrentCulture);
        }
    }
}
