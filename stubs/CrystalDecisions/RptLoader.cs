// Stand-in for the Crystal Reports .rpt file reader: the stand-in's .rpt is a small XML file of its own, described below.
//
// The stand-in's .rpt format (XML, UTF-8):
//
//   <report title="Orders by region" comments="Monthly figures">
//     <selection>{Orders.Region} = {?Region} and {Orders.Amount} > 10</selection>   (optional)
//     <parameter name="Region" type="string" prompt="Pick a region"
//                kind="discrete" multiple="true" optional="false">               (see attributes below)
//       <default value="North" description="Northern region"/>                  (discrete default)
//       <default start="1" end="10" description="small"/>                        (range default)
//     </parameter>
//     <table name="Orders" server="SRV1" database="Sales" user="report" password="secret" type="ODBC (RDO)">
//       <field name="Region" type="string"/>
//       <field name="Amount" type="number"/>
//       <field name="OrderDate" type="date"/>
//     </table>
//     <rows>
//       <row Orders.Region="North" Orders.Amount="120.5" Orders.OrderDate="2024-01-31"/>
//     </rows>
//     <subreport name="Details"> ...the same children as <report> (no title)... </subreport>
//   </report>
//
// <parameter> attributes: name (required); type = string|number|date|datetime|boolean (default string);
//   prompt (prompt text); kind = discrete|range|both (default discrete); multiple, optional, editable
//   (default true), storedproc (a stored-procedure parameter), dynamic (sets Attributes("IsDCP")),
//   shown (default true: placed on the report, counts in UseCount) = true|false;
//   display = value|description (DefaultValueDisplayType); in a subreport linked="true" with
//   link="MainParam" (default: the same name) takes its values from the main report's parameter.
// <table> attributes: name (required), server, database, user, integrated (true|false),
//   type (the QE_DatabaseType attribute; default "ODBC (RDO)"), password: when given, the table's
//   records can only be read after ApplyLogOnInfo handed over that same password.
// <field> types: string, number, currency, int, boolean, date, datetime (default string).
// <row> attributes are named "Table.Field" and hold invariant-culture text (dates yyyy-MM-dd, datetimes
//   yyyy-MM-ddTHH:mm:ss, numbers with a '.' decimal point, booleans true/false); a missing one is null.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;
using CrystalDecisions.Shared;

namespace CrystalDecisions.CrystalReports.Engine
{
    internal static class RptLoader
    {
        internal static void Fill(ReportDocument doc, byte[] bytes, string path)
        {
            var xml = new XmlDocument();
            try
            {
                using (var ms = new MemoryStream(bytes)) xml.Load(ms);
            }
            catch (XmlException ex)
            {
                throw new Exception("Load report failed: " + path + " is not a stand-in .rpt file (" + ex.Message + ")", ex);
            }
            var root = xml.DocumentElement;
            if (root == null || root.Name != "report")
                throw new Exception("Load report failed: " + path + " has no <report> root element.");

            doc.FilePath = path;
            doc.FileBytes = bytes;
            doc.OwnParameters.Clear(); doc.Rows.Clear(); doc.Subreports.Clear();
            doc.Database.Tables.Items.Clear();
            doc.ReportDefinition.Sections.Items.Clear();
            doc.SummaryInfo.ReportTitle = Attr(root, "title", "");
            doc.SummaryInfo.ReportComments = Attr(root, "comments", "");
            FillBody(doc, root);

            var header = new Section("ReportHeaderSection1");
            var detail = new Section("DetailSection1");
            var footer = new Section("ReportFooterSection1");
            int n = 0;
            foreach (XmlElement s in root.SelectNodes("subreport"))
            {
                var sub = new ReportDocument { OwnName = Attr(s, "name", "Subreport" + (n + 1)), Parent = doc, FilePath = path };
                FillBody(sub, s);
                doc.Subreports.Add(sub);
                footer.ReportObjects.Items.Add(new SubreportObject("Subreport" + (++n), sub));
            }
            doc.ReportDefinition.Sections.Items.AddRange(new[] { header, detail, footer });
        }

        private static void FillBody(ReportDocument doc, XmlElement e)
        {
            var sel = e.SelectSingleNode("selection");
            doc.Formula = sel == null ? "" : sel.InnerText.Trim();

            foreach (XmlElement p in e.SelectNodes("parameter"))
            {
                var def = new ParameterFieldDefinition(Required(p, "name"))
                {
                    Owner = doc,
                    ParameterValueKind = ParamKind(Attr(p, "type", "string")),
                    PromptText = Attr(p, "prompt", ""),
                    EnableAllowMultipleValue = Bool(p, "multiple", false),
                    IsOptionalPrompt = Bool(p, "optional", false),
                    EnableAllowEditingDefaultValue = Bool(p, "editable", true),
                    ParameterType = Bool(p, "storedproc", false) ? ParameterType.StoredProcedureParameter : ParameterType.ReportParameter,
                    DefaultValueDisplayType = Attr(p, "display", "value") == "description"
                        ? DefaultValueDisplayType.Description : DefaultValueDisplayType.DescriptionAndValue,
                    IsLinked = Bool(p, "linked", false),
                    Shown = Bool(p, "shown", true),
                };
                def.LinkName = Attr(p, "link", def.Name);
                switch (Attr(p, "kind", "discrete"))
                {
                    case "range": def.DiscreteOrRangeKind = DiscreteOrRangeKind.RangeValue; break;
                    case "both": def.DiscreteOrRangeKind = DiscreteOrRangeKind.DiscreteAndRangeValue; break;
                    default: def.DiscreteOrRangeKind = DiscreteOrRangeKind.DiscreteValue; break;
                }
                if (Bool(p, "dynamic", false)) def.Attributes["IsDCP"] = true;
                foreach (XmlElement d in p.SelectNodes("default"))
                {
                    if (d.HasAttribute("start") || d.HasAttribute("end"))
                        def.DefaultValues.Add(new ParameterRangeValue
                        {
                            StartValue = d.GetAttribute("start"), EndValue = d.GetAttribute("end"),
                            Description = Attr(d, "description", "")
                        });
                    else
                        def.DefaultValues.Add(new ParameterDiscreteValue { Value = Attr(d, "value", ""), Description = Attr(d, "description", "") });
                }
                doc.OwnParameters.Add(def);
            }

            var types = new Dictionary<string, FieldValueType>(StringComparer.OrdinalIgnoreCase);
            foreach (XmlElement t in e.SelectNodes("table"))
            {
                var table = new Table(Required(t, "name"))
                {
                    DatabaseType = Attr(t, "type", "ODBC (RDO)"),
                    RequiredPassword = t.HasAttribute("password") ? t.GetAttribute("password") : null,
                };
                table.Current.ServerName = Attr(t, "server", "");
                table.Current.DatabaseName = Attr(t, "database", "");
                table.Current.UserID = t.HasAttribute("user") ? t.GetAttribute("user") : null;
                table.Current.IntegratedSecurity = Bool(t, "integrated", false);
                foreach (XmlElement f in t.SelectNodes("field"))
                {
                    var type = FieldType(Attr(f, "type", "string"));
                    var field = new DatabaseFieldDefinition(table.Name, Required(f, "name"), type);
                    table.Fields.Items.Add(field);
                    types[table.Name + "." + field.Name] = type;
                }
                doc.Database.Tables.Items.Add(table);
            }

            foreach (XmlElement r in e.SelectNodes("rows/row"))
            {
                var row = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                foreach (var key in types.Keys) row[key] = null;
                foreach (XmlAttribute a in r.Attributes)
                {
                    FieldValueType type;
                    if (!types.TryGetValue(a.Name, out type))
                        throw new Exception("Load report failed: row column " + a.Name + " is not a declared Table.Field.");
                    row[a.Name] = ParseValue(a.Value, type);
                }
                doc.Rows.Add(row);
            }
        }

        internal static object ParseValue(string text, FieldValueType type)
        {
            var inv = CultureInfo.InvariantCulture;
            switch (type)
            {
                case FieldValueType.StringField: return text;
                case FieldValueType.BooleanField: return text == "1" || text.Equals("true", StringComparison.OrdinalIgnoreCase);
                case FieldValueType.DateField: return DateTime.Parse(text, inv).Date;
                case FieldValueType.DateTimeField: return DateTime.Parse(text, inv);
                default: return double.Parse(text, NumberStyles.Float, inv);
            }
        }

        private static FieldValueType FieldType(string t)
        {
            switch (t)
            {
                case "number": return FieldValueType.NumberField;
                case "currency": return FieldValueType.CurrencyField;
                case "int": return FieldValueType.Int32sField;
                case "boolean": return FieldValueType.BooleanField;
                case "date": return FieldValueType.DateField;
                case "datetime": return FieldValueType.DateTimeField;
                case "string": return FieldValueType.StringField;
                default: throw new Exception("Load report failed: unknown field type " + t);
            }
        }

        private static ParameterValueKind ParamKind(string t)
        {
            switch (t)
            {
                case "number": return ParameterValueKind.NumberParameter;
                case "date": return ParameterValueKind.DateParameter;
                case "datetime": return ParameterValueKind.DateTimeParameter;
                case "boolean": return ParameterValueKind.BooleanParameter;
                case "string": return ParameterValueKind.StringParameter;
                default: throw new Exception("Load report failed: unknown parameter type " + t);
            }
        }

        private static string Attr(XmlElement e, string name, string fallback)
        {
            return e.HasAttribute(name) ? e.GetAttribute(name) : fallback;
        }

        private static string Required(XmlElement e, string name)
        {
            if (!e.HasAttribute(name) || e.GetAttribute(name).Length == 0)
                throw new Exception("Load report failed: <" + e.Name + "> needs a " + name + " attribute.");
            return e.GetAttribute(name);
        }

        private static bool Bool(XmlElement e, string name, bool fallback)
        {
            return e.HasAttribute(name) ? e.GetAttribute(name).Equals("true", StringComparison.OrdinalIgnoreCase) : fallback;
        }
    }
}
