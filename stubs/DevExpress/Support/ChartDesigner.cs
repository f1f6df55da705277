// Stand-in for the DevExpress chart, data-browsing, JSON-conversion and design-mode types the first commit's chart designer files (DevExpress.XtraCharts.Web.Designer) use: a chart is its XML layout, images show that layout as text.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Text;
using System.Web;
using System.Xml;
using System.Xml.Linq;

namespace DevExpress.Web.Internal
{
    /// <summary>
    /// Gives the chart designer a small working model of the chart pipeline. WebChartControl saves
    /// its Chart's XDocument layout to a stream, and JsonConverter turns that XML into JSON and
    /// back. PreviewChartContainer takes the JSON from a ChartLayout and draws that text into a 640
    /// by 480 bitmap. DataSortedPropertiesProvider turns a data source and an optional dotted
    /// member path into a property collection, taken from an ITypedList, a generic or array element
    /// type, the first item of a list, or the object itself. It hands the fields, sorted by name,
    /// to the callback before it returns. ClientControlsDesignModeImages opens an embedded PNG
    /// resource.
    /// </summary>
    public enum RequestEvent { BeginRequest, PostAuthorizeRequest }

    // A handler that takes requests its RequestRecipient accepts.
    public interface IHttpModuleSubscriber
    {
        bool RequestRecipient(HttpRequest request, RequestEvent requestEvent);
        void ProcessRequest();
    }
}

namespace DevExpress.Web.WebClientUIControl.Internal
{
    // Icon of a client control shown at design time: resource path + icon name + ".png" in the
    // assembly of GetResourceType().
    public abstract class ClientControlsDesignModeImages
    {
        protected abstract string IconName { get; }
        protected abstract Type GetResourceType();
        protected abstract string GetResourceImagePath();

        public Stream OpenIcon()
        {
            return GetResourceType().Assembly.GetManifestResourceStream(GetResourceImagePath() + IconName + ".png");
        }
    }

    public class ClientControlsDesignModeInfo
    {
        public ClientControlsDesignModeInfo(string name, string description) { Name = name; Description = description; }
        public string Name { get; private set; }
        public string Description { get; private set; }
    }

    public class ClientControlsDesignModeControlInfo<TImages> : ClientControlsDesignModeInfo where TImages : ClientControlsDesignModeImages, new()
    {
        public ClientControlsDesignModeControlInfo(string name, string description) : base(name, description) { }
        public TImages Images { get { return new TImages(); } }
    }
}

namespace DevExpress.XtraCharts.Native
{
    // A chart: its layout is an XML document (root <Chart>).
    public class Chart
    {
        public XDocument Layout { get; private set; } = new XDocument(new XElement("Chart"));

        public void LoadLayout(Stream stream) { Layout = XDocument.Load(stream); }
        public void SaveLayout(Stream stream) { Layout.Save(stream); }
    }

    public interface IChartContainer
    {
        Chart Chart { get; }
    }

    [DataContract]
    public class ChartLayout
    {
        // The chart as JSON text.
        [DataMember(Name = "chart")]
        public string Chart { get; set; }
    }

    // Builds a chart from a layout contract and draws it.
    public sealed class PreviewChartContainer : IDisposable
    {
        private readonly string _json;

        private PreviewChartContainer(string json) { _json = json ?? ""; }

        public static PreviewChartContainer CreateFromContract(ChartLayout layout) { return new PreviewChartContainer(layout.Chart); }

        // The stand-in draws the chart's layout as text lines.
        public Bitmap CreateBitmap()
        {
            Bitmap bmp = new Bitmap(640, 480);
            using (Graphics g = Graphics.FromImage(bmp))
            using (Font font = new Font(FontFamily.GenericMonospace, 9))
            {
                g.Clear(Color.White);
                g.DrawString(_json, font, Brushes.Black, new RectangleF(4, 4, 632, 472));
            }
            return bmp;
        }

        // The stand-in knows no view types, so none is incompatible with another.
        public int[] GetIndexesOfIncompatibleViews() { return new int[0]; }

        public void Dispose() { }
    }
}

namespace DevExpress.XtraCharts.Web
{
    using DevExpress.XtraCharts.Native;

    public class WebChartControl : System.Web.UI.WebControls.WebControl, IChartContainer
    {
        private readonly Chart _chart = new Chart();

        Chart IChartContainer.Chart { get { return _chart; } }

        public void SaveToStream(Stream stream) { _chart.SaveLayout(stream); }
    }
}

namespace DevExpress.XtraCharts.Web.Designer
{
    /// <summary>
    /// In this stub the designer adds nothing to ASPxWebControl, unlike the DevExpress control,
    /// which hosts the chart designer's editing UI.
    /// </summary>
    public class ASPxChartDesigner : DevExpress.Web.ASPxWebControl { }
}

namespace DevExpress.XtraPrinting.Native.WebClientUIControl
{
    // XML <-> JSON: attributes become "@name" members, repeated child elements arrays, text
    // content "#text". With includeRoot the JSON is { "RootName": {...} }; otherwise the root's
    // content alone, read back under a root named "root".
    public static class JsonConverter
    {
        public static string XmlToJson(Stream xml, bool includeRoot)
        {
            xml.Position = 0;
            XElement root = XElement.Load(xml);
            StringBuilder sb = new StringBuilder();
            if (includeRoot)
            {
                sb.Append("{").Append(Quote(root.Name.LocalName)).Append(":");
                WriteElement(root, sb);
                sb.Append("}");
            }
            else WriteElement(root, sb);
            return sb.ToString();
        }

        public static byte[] JsonToXml(string json, bool includeRoot)
        {
            byte[] bytes = Encoding.UTF8.GetBytes(json);
            XElement mapped;
            using (XmlDictionaryReader reader = JsonReaderWriterFactory.CreateJsonReader(bytes, XmlDictionaryReaderQuotas.Max))
                mapped = XElement.Load(reader);
            XElement result;
            if (includeRoot)
            {
                XElement first = mapped.Elements().First();
                result = new XElement(XmlConvert.EncodeLocalName(KeyOf(first)));
                FillElement(result, first);
            }
            else
            {
                result = new XElement("root");
                FillElement(result, mapped);
            }
            return Encoding.UTF8.GetBytes(result.ToString(SaveOptions.DisableFormatting));
        }

        private static void WriteElement(XElement e, StringBuilder sb)
        {
            if (!e.HasAttributes && !e.HasElements) { sb.Append(Quote(e.Value)); return; }
            List<string> members = new List<string>();
            foreach (XAttribute a in e.Attributes())
                if (!a.IsNamespaceDeclaration) members.Add(Quote("@" + a.Name.LocalName) + ":" + Quote(a.Value));
            foreach (IGrouping<XName, XElement> g in e.Elements().GroupBy(c => c.Name))
            {
                StringBuilder inner = new StringBuilder();
                if (g.Count() == 1) WriteElement(g.First(), inner);
                else
                {
                    inner.Append("[");
                    bool first = true;
                    foreach (XElement c in g) { if (!first) inner.Append(","); WriteElement(c, inner); first = false; }
                    inner.Append("]");
                }
                members.Add(Quote(g.Key.LocalName) + ":" + inner);
            }
            string text = string.Concat(e.Nodes().OfType<XText>().Select(t => t.Value));
            if (text.Trim().Length > 0) members.Add(Quote("#text") + ":" + Quote(text));
            sb.Append("{").Append(string.Join(",", members)).Append("}");
        }

        private static string Quote(string s) { return "\"" + HttpUtility.JavaScriptStringEncode(s) + "\""; }

        // The member name of an element of the JSON reader's XML mapping.
        private static string KeyOf(XElement mapped)
        {
            XAttribute item = mapped.Attribute("item");
            return item != null ? item.Value : XmlConvert.DecodeName(mapped.Name.LocalName);
        }

        private static void FillElement(XElement target, XElement mapped)
        {
            string type = (string)mapped.Attribute("type") ?? "string";
            if (type != "object") { target.Value = mapped.Value; return; }
            foreach (XElement member in mapped.Elements())
            {
                string key = KeyOf(member);
                if (key.StartsWith("@")) target.SetAttributeValue(key.Substring(1), member.Value);
                else if (key == "#text") target.Add(new XText(member.Value));
                else if ((string)member.Attribute("type") == "array")
                    foreach (XElement element in member.Elements())
                    {
                        XElement child = new XElement(XmlConvert.EncodeLocalName(key));
                        FillElement(child, element);
                        target.Add(child);
                    }
                else
                {
                    XElement child = new XElement(XmlConvert.EncodeLocalName(key));
                    FillElement(child, member);
                    target.Add(child);
                }
            }
        }
    }
}

namespace DevExpress.XtraPrinting.Native.WebClientUIControl.DataContracts
{
    [DataContract]
    public class FieldListNode
    {
        [DataMember(Name = "name")] public string Name { get; set; }
        [DataMember(Name = "displayName")] public string DisplayName { get; set; }
        [DataMember(Name = "isList")] public bool IsList { get; set; }
        [DataMember(Name = "specifics")] public string Specifics { get; set; }
    }
}

namespace DevExpress.Data.Browsing
{
    public class DataContextOptions
    {
        public DataContextOptions(bool suppressListFilling, bool useDisplayName)
        {
            SuppressListFilling = suppressListFilling;
            UseDisplayName = useDisplayName;
        }
        public bool SuppressListFilling { get; private set; }
        public bool UseDisplayName { get; private set; }
    }

    public class DataContext
    {
        public DataContext(DataContextOptions options) { Options = options; }
        public DataContextOptions Options { get; private set; }
    }

    public class DataContextServiceBase
    {
        public DataContext CreateDataContext(DataContextOptions options) { return new DataContext(options); }
    }
}

namespace DevExpress.Data.Browsing.Design
{
    public enum TypeSpecifics { Default, String, Integer, Float, Date, Bool, List }

    public class DataFieldInfo
    {
        public string Name { get; set; }
        public string DisplayName { get; set; }
        public bool IsListType { get; set; }
        public bool IsComplex { get; set; }
        public TypeSpecifics Specifics { get; set; }
    }

    public class GetPropertiesEventArgs : EventArgs
    {
        public GetPropertiesEventArgs(DataFieldInfo[] properties) { Properties = properties; }
        public DataFieldInfo[] Properties { get; private set; }
    }

    // Lists the fields of a data source's items (DataSet tables, DataTable/DataView rows, typed
    // lists, objects), following a dotted data member path, sorted by name.
    public sealed class DataSortedPropertiesProvider : IDisposable
    {
        private readonly DataContext _context;

        public DataSortedPropertiesProvider(DataContext context, DataContextServiceBase service) { _context = context; }

        public void GetListItemProperties(object dataSource, string dataMember, EventHandler<GetPropertiesEventArgs> callback)
        {
            PropertyDescriptorCollection props = ItemProperties(dataSource, dataMember);
            DataFieldInfo[] fields = props.Cast<PropertyDescriptor>()
                .OrderBy(p => p.Name, StringComparer.OrdinalIgnoreCase)
                .Select(Describe).ToArray();
            callback(this, new GetPropertiesEventArgs(fields));
        }

        private DataFieldInfo Describe(PropertyDescriptor p)
        {
            Type t = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
            bool isList = t != typeof(string) && typeof(IEnumerable).IsAssignableFrom(t);
            bool complex = !isList && !t.IsPrimitive && !t.IsEnum && t != typeof(string) && t != typeof(decimal)
                           && t != typeof(DateTime) && t != typeof(Guid) && t != typeof(object) && t != typeof(byte[]);
            return new DataFieldInfo
            {
                Name = p.Name,
                DisplayName = _context.Options.UseDisplayName ? p.DisplayName : p.Name,
                IsListType = isList,
                IsComplex = complex,
                Specifics = isList ? TypeSpecifics.List : SpecificsOf(t)
            };
        }

        private static TypeSpecifics SpecificsOf(Type t)
        {
            switch (Type.GetTypeCode(t))
            {
                case TypeCode.String: case TypeCode.Char: return TypeSpecifics.String;
                case TypeCode.Boolean: return TypeSpecifics.Bool;
                case TypeCode.DateTime: return TypeSpecifics.Date;
                case TypeCode.Single: case TypeCode.Double: case TypeCode.Decimal: return TypeSpecifics.Float;
                case TypeCode.Byte: case TypeCode.SByte: case TypeCode.Int16: case TypeCode.UInt16:
                case TypeCode.Int32: case TypeCode.UInt32: case TypeCode.Int64: case TypeCode.UInt64: return TypeSpecifics.Integer;
                default: return TypeSpecifics.Default;
            }
        }

        private static PropertyDescriptorCollection ItemProperties(object source, string dataMember)
        {
            if (!(source is DataSet) && source is IListSource) source = ((IListSource)source).GetList();
            string[] path = string.IsNullOrEmpty(dataMember) ? new string[0] : dataMember.Split('.');
            int start = 0;
            DataSet ds = source as DataSet;
            if (ds != null)
            {
                if (path.Length == 0) return new PropertyDescriptorCollection(null);
                source = ds.Tables[path[0]].DefaultView;
                start = 1;
            }
            PropertyDescriptorCollection props = ListProperties(source);
            for (int i = start; i < path.Length; i++)
            {
                PropertyDescriptor p = props.Find(path[i], true);
                if (p == null) return new PropertyDescriptorCollection(null);
                props = p.GetChildProperties();
                Type element = ElementType(p.PropertyType);
                if (element != null) props = TypeDescriptor.GetProperties(element);
            }
            return props;
        }

        private static PropertyDescriptorCollection ListProperties(object source)
        {
            ITypedList typed = source as ITypedList;
            if (typed != null) return typed.GetItemProperties(null);
            Type element = source == null ? null : ElementType(source.GetType());
            if (element != null) return TypeDescriptor.GetProperties(element);
            IEnumerable list = source as IEnumerable;
            if (list != null) foreach (object first in list) return TypeDescriptor.GetProperties(first);
            return source == null ? new PropertyDescriptorCollection(null) : TypeDescriptor.GetProperties(source);
        }

        private static Type ElementType(Type t)
        {
            if (t == typeof(string)) return null;
            if (t.IsArray) return t.GetElementType();
            Type e = t.GetInterfaces().Concat(new[] { t })
                .Where(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IEnumerable<>))
                .Select(i => i.GetGenericArguments()[0]).FirstOrDefault();
            return e;
        }

        public void Dispose() { }
    }
}
