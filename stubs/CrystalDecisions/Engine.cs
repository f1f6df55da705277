// Stand-in for CrystalDecisions.CrystalReports.Engine (ReportDocument and its tables, parameters, sections, subreports): only the members the program calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using CrystalDecisions.Shared;

namespace CrystalDecisions.CrystalReports.Engine
{
    /// <summary>
    /// A report loaded from the stand-in's .rpt file (see RptLoader for the format). Records are
    /// read from the rows the file holds, filtered by the record selection formula and the
    /// parameters' current values, whenever HasRecords/ReadRecords/an export/the viewer asks.
    /// </summary>
    public class ReportDocument : IDisposable, CrystalDecisions.ReportSource.IReportSource
    {
        internal string FilePath;
        internal byte[] FileBytes;
        internal string OwnName = "";          // "" for a main report, the subreport's name otherwise
        internal ReportDocument Parent;
        internal readonly List<ParameterFieldDefinition> OwnParameters = new List<ParameterFieldDefinition>();
        internal readonly List<Dictionary<string, object>> Rows = new List<Dictionary<string, object>>();
        internal readonly List<ReportDocument> Subreports = new List<ReportDocument>();
        internal string Formula = "";
        private bool loaded;

        public ReportDocument()
        {
            Database = new Database();
            DataDefinition = new DataDefinition(this);
            ReportDefinition = new ReportDefinition();
            SummaryInfo = new SummaryInfo();
            PrintOptions = new PrintOptions();
        }

        public Database Database { get; }
        public DataDefinition DataDefinition { get; }
        public ReportDefinition ReportDefinition { get; }
        public SummaryInfo SummaryInfo { get; }
        public PrintOptions PrintOptions { get; }

        public string RecordSelectionFormula
        {
            get { return Formula; }
            set { Formula = value ?? ""; }
        }

        public void Load(string filename) { Load(filename, OpenReportMethod.OpenReportByDefault); }

        /// <summary>Reads the whole file into memory (both open methods), so the file stays free.</summary>
        public void Load(string filename, OpenReportMethod openMethod)
        {
            byte[] bytes;
            try { bytes = File.ReadAllBytes(filename); }
            catch (Exception ex) { throw new Exception("Load report failed: " + filename, ex); }
            RptLoader.Fill(this, bytes, filename);
            loaded = true;
        }

        /// <summary>Nothing is cached between reads, so the next read already sees fresh data.</summary>
        public void Refresh() { CheckLoaded(); }

        public void Close()
        {
            loaded = false;
            FileBytes = null;
        }

        public void Dispose() { Close(); }

        public DataSourceConnections DataSourceConnections
        {
            get
            {
                CheckLoaded();
                var list = new List<ConnectionInfo>();
                foreach (var t in Database.Tables)
                {
                    var c = t.Current;
                    if (list.Any(x => x.ServerName == c.ServerName && x.DatabaseName == c.DatabaseName && x.UserID == c.UserID)) continue;
                    var info = c.Copy();
                    info.Password = null;
                    info.Attributes.Collection.Add(new NameValuePair2("QE_DatabaseType", t.DatabaseType));
                    list.Add(info);
                }
                return new DataSourceConnections(list);
            }
        }

        /// <summary>All parameters (the subreports' too) as ParameterField items with their current values.</summary>
        public ParameterFields ParameterFields
        {
            get
            {
                return new ParameterFields(DataDefinition.ParameterFields
                    .Select(p => new ParameterField(p.Name, p.ReportName, () => p.CurrentValues)).ToList());
            }
        }

        public void SetParameterValue(string name, object val)
        {
            DataDefinition.ParameterFields[name].SetValue(val);
        }

        public void SetParameterValue(string name, object val, string subreport)
        {
            DataDefinition.ParameterFields[name, subreport].SetValue(val);
        }

        /// <summary>Reads the records (checks logon and parameter values); throws as an export would.</summary>
        public void ReadRecords() { ReadRows(); }

        public bool HasRecords => ReadRows().Count > 0;

        public void ExportToDisk(ExportFormatType formatType, string fileName)
        {
            ReportOutput.Write(this, formatType, fileName, null);
        }

        public void Export(ExportOptions options)
        {
            if (options == null) throw new ArgumentNullException(nameof(options));
            var disk = options.ExportDestinationOptions as DiskFileDestinationOptions;
            if (disk == null || string.IsNullOrEmpty(disk.DiskFileName))
                throw new ArgumentException("Export needs DiskFileDestinationOptions with a DiskFileName.");
            ReportOutput.Write(this, options.ExportFormatType, disk.DiskFileName, options.ExportFormatOptions);
        }

        /// <summary>
        /// No printer exists here: the printed output (the report as text, once per copy) is appended
        /// to a text file in the system temp folder named after the printer, e.g. /tmp/Office_Printer.txt.
        /// </summary>
        public void PrintToPrinter(int nCopies, bool collated, int startPageN, int endPageN)
        {
            // collated, startPageN and endPageN are ignored here, so every copy holds the whole
            // report. In Crystal Reports, collated sets collation and the two page numbers pick
            // the page range, with 0 and 0 meaning all pages.
            string printer = string.IsNullOrEmpty(PrintOptions.PrinterName) ? "DefaultPrinter" : PrintOptions.PrinterName;
            foreach (char c in Path.GetInvalidFileNameChars()) printer = printer.Replace(c, '_');
            string text = ReportOutput.BuildText(this);
            string target = Path.Combine(Path.GetTempPath(), printer + ".txt");
            for (int i = 0; i < Math.Max(1, nCopies); i++) File.AppendAllText(target, text);
        }

        // ------------------------------------------------------------ internals

        internal void CheckLoaded()
        {
            var root = this;
            while (root.Parent != null) root = root.Parent;
            if (!root.loaded) throw new InvalidOperationException("The report is not loaded.");
        }

        /// <summary>Checks missing parameter values and table logons, then filters the rows.</summary>
        internal List<Dictionary<string, object>> ReadRows()
        {
            CheckLoaded();
            var missing = OwnParameters.Where(p => !p.IsLinked && !p.IsOptionalPrompt
                                                  && p.CurrentValues.Count == 0 && !p.CurrentValues.IsNoValue)
                                       .Select(p => p.Name).ToList();
            if (missing.Count > 0)
                throw new Exception("Missing parameter values: " + string.Join(", ", missing) +
                                    (OwnName.Length > 0 ? " (subreport " + OwnName + ")" : ""));
            foreach (var t in Database.Tables) t.CheckLogOn();
            var formula = new SelectionFormula(Formula, ParameterValuesFor);
            return Rows.Where(formula.Matches).ToList();
        }

        /// <summary>The values a {?Name} in this report's formula stands for (linked ones come from the main report).</summary>
        internal ParameterValues ParameterValuesFor(string name)
        {
            var p = OwnParameters.FirstOrDefault(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
            if (p == null) return null;
            if (p.IsLinked && Parent != null && p.CurrentValues.Count == 0)
                return Parent.ParameterValuesFor(p.LinkName);
            return p.CurrentValues;
        }
    }

    // ---------------------------------------------------------------- database

    public class Database
    {
        public Tables Tables { get; } = new Tables();
    }

    public class Tables : IEnumerable<Table>
    {
        internal readonly List<Table> Items = new List<Table>();
        public int Count => Items.Count;
        public Table this[int index] => Items[index];
        public Table this[string name] => Items.First(t => string.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase));
        public IEnumerator<Table> GetEnumerator() { return Items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return Items.GetEnumerator(); }
    }

    public class Table
    {
        internal ConnectionInfo Current = new ConnectionInfo();
        internal string RequiredPassword;     // from the .rpt; null = no logon needed
        internal string DatabaseType = "ODBC (RDO)";

        internal Table(string name) { Name = name; Fields = new DatabaseFieldDefinitions(); }

        public string Name { get; }
        public DatabaseFieldDefinitions Fields { get; }

        /// <summary>A copy of the table's logon info; change it and hand it back with ApplyLogOnInfo.</summary>
        public TableLogOnInfo LogOnInfo => new TableLogOnInfo { ConnectionInfo = Current.Copy(), TableName = Name };

        public void ApplyLogOnInfo(TableLogOnInfo logOnInfo)
        {
            if (logOnInfo == null) throw new ArgumentNullException(nameof(logOnInfo));
            Current = logOnInfo.ConnectionInfo.Copy();
        }

        /// <summary>A table whose .rpt entry names a password can only be read after that password was applied.</summary>
        internal void CheckLogOn()
        {
            if (RequiredPassword != null && Current.Password != RequiredPassword)
                throw new Exception("Logon failed for table '" + Name + "' on server '" + Current.ServerName +
                                    "', database '" + Current.DatabaseName + "', user '" + Current.UserID + "'.");
        }
    }

    public class FieldDefinition
    {
        internal FieldDefinition(string name, FieldValueType valueType) { Name = name; ValueType = valueType; }
        public string Name { get; }
        public FieldValueType ValueType { get; }
    }

    public class DatabaseFieldDefinition : FieldDefinition
    {
        internal DatabaseFieldDefinition(string tableName, string name, FieldValueType valueType) : base(name, valueType)
        {
            TableName = tableName;
        }
        public string TableName { get; }
    }

    public class DatabaseFieldDefinitions : IEnumerable<DatabaseFieldDefinition>
    {
        internal readonly List<DatabaseFieldDefinition> Items = new List<DatabaseFieldDefinition>();
        public int Count => Items.Count;
        public DatabaseFieldDefinition this[int index] => Items[index];
        public IEnumerator<DatabaseFieldDefinition> GetEnumerator() { return Items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return Items.GetEnumerator(); }
    }

    // ---------------------------------------------------------------- parameters

    public class DataDefinition
    {
        private readonly ReportDocument owner;
        internal DataDefinition(ReportDocument owner) { this.owner = owner; }

        /// <summary>This report's parameters, then (for a main report) every subreport's, whose ReportName is the subreport's name.</summary>
        public ParameterFieldDefinitions ParameterFields
        {
            get
            {
                var list = new List<ParameterFieldDefinition>(owner.OwnParameters);
                foreach (var s in owner.Subreports) list.AddRange(s.OwnParameters);
                return new ParameterFieldDefinitions(owner, list);
            }
        }

        public string RecordSelectionFormula
        {
            get { return owner.RecordSelectionFormula; }
            set { owner.RecordSelectionFormula = value; }
        }
    }

    public class ParameterFieldDefinitions : IEnumerable<ParameterFieldDefinition>
    {
        private readonly ReportDocument owner;
        private readonly List<ParameterFieldDefinition> items;
        internal ParameterFieldDefinitions(ReportDocument owner, List<ParameterFieldDefinition> items) { this.owner = owner; this.items = items; }

        public int Count => items.Count;
        public ParameterFieldDefinition this[int index] => items[index];

        /// <summary>A parameter of this report itself (not of a subreport).</summary>
        public ParameterFieldDefinition this[string name]
        {
            get
            {
                return owner.OwnParameters.FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
                       ?? throw new ArgumentException("Invalid parameter field name: " + name);
            }
        }

        public ParameterFieldDefinition this[string name, string subreportName]
        {
            get
            {
                return items.FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase)
                                                  && string.Equals(p.ReportName, subreportName, StringComparison.OrdinalIgnoreCase))
                       ?? throw new ArgumentException("Invalid parameter field name: " + name + " in subreport " + subreportName);
            }
        }

        public IEnumerator<ParameterFieldDefinition> GetEnumerator() { return items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    public class ParameterFieldDefinition
    {
        internal ReportDocument Owner;
        internal string LinkName;             // the main report's parameter a linked one takes its values from
        internal bool Shown = true;           // placed on the report (counts as one use)
        private ParameterValues current = new ParameterValues();
        private ParameterValues defaults = new ParameterValues();

        internal ParameterFieldDefinition(string name) { Name = name; }

        public string Name { get; }
        public string ParameterFieldName => Name;
        public string ReportName => Owner == null ? "" : Owner.OwnName;
        public FieldKind Kind => FieldKind.ParameterField;
        public bool IsLinked { get; internal set; }
        public DiscreteOrRangeKind DiscreteOrRangeKind { get; internal set; }
        public bool EnableAllowMultipleValue { get; internal set; }
        public bool EnableAllowEditingDefaultValue { get; internal set; } = true;
        public ParameterValueKind ParameterValueKind { get; internal set; }
        public ParameterType ParameterType { get; internal set; }
        public DefaultValueDisplayType DefaultValueDisplayType { get; internal set; }
        public string PromptText { get; internal set; } = "";
        public bool IsOptionalPrompt { get; internal set; }

        /// <summary>Holds "IsDCP" = True for a parameter the .rpt marks dynamic.</summary>
        public Hashtable Attributes { get; } = new Hashtable();

        public FieldValueType ValueType
        {
            get
            {
                switch (ParameterValueKind)
                {
                    case ParameterValueKind.NumberParameter: return FieldValueType.NumberField;
                    case ParameterValueKind.DateParameter: return FieldValueType.DateField;
                    case ParameterValueKind.DateTimeParameter: return FieldValueType.DateTimeField;
                    case ParameterValueKind.BooleanParameter: return FieldValueType.BooleanField;
                    default: return FieldValueType.StringField;
                }
            }
        }

        /// <summary>Uses in the record selection formula ({?Name}), plus one when the parameter is placed on the report.</summary>
        public int UseCount
        {
            get
            {
                string f = Owner?.Formula ?? "", token = "{?" + Name + "}";
                int n = Shown ? 1 : 0;
                for (int i = f.IndexOf(token, StringComparison.OrdinalIgnoreCase); i >= 0;
                     i = f.IndexOf(token, i + token.Length, StringComparison.OrdinalIgnoreCase)) n++;
                return n;
            }
        }

        public ParameterValues DefaultValues => defaults;
        public ParameterValues CurrentValues => current;
        public bool HasCurrentValue => current.Count > 0;

        public void ApplyCurrentValues(ParameterValues values) { current = values == null ? new ParameterValues() : values.Copy(); }
        public void ApplyDefaultValues(ParameterValues values) { defaults = values == null ? new ParameterValues() : values.Copy(); }

        /// <summary>SetParameterValue: replaces the current value, or adds to the values of a multi-value parameter.</summary>
        internal void SetValue(object val)
        {
            ParameterValue v = val as ParameterValue ?? new ParameterDiscreteValue { Value = val };
            if (!EnableAllowMultipleValue || current.IsNoValue) current = new ParameterValues();
            if (!current.Contains(v)) current.Add(v);
        }
    }

    // ---------------------------------------------------------------- layout: sections and subreports

    public class ReportDefinition
    {
        public Sections Sections { get; } = new Sections();
    }

    public class SectionCollection : IEnumerable<Section>
    {
        internal readonly List<Section> Items = new List<Section>();
        public int Count => Items.Count;
        public Section this[int index] => Items[index];
        public IEnumerator<Section> GetEnumerator() { return Items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return Items.GetEnumerator(); }
    }

    public class Sections : SectionCollection { }

    public class Section
    {
        internal Section(string name) { Name = name; }
        public string Name { get; }
        public ReportObjects ReportObjects { get; } = new ReportObjects();
    }

    public class ReportObjects : IEnumerable<ReportObject>
    {
        internal readonly List<ReportObject> Items = new List<ReportObject>();
        public int Count => Items.Count;
        public ReportObject this[int index] => Items[index];
        public IEnumerator<ReportObject> GetEnumerator() { return Items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return Items.GetEnumerator(); }
    }

    public abstract class ReportObject
    {
        internal ReportObject(string name) { Name = name; }
        public string Name { get; }
        public abstract ReportObjectKind Kind { get; }
    }

    public class SubreportObject : ReportObject
    {
        private readonly ReportDocument subreport;
        internal SubreportObject(string name, ReportDocument subreport) : base(name) { this.subreport = subreport; }
        public override ReportObjectKind Kind => ReportObjectKind.SubreportObject;
        public string SubreportName => subreport.OwnName;

        /// <summary>The subreport's document; the same object on every call, so logons applied to it stay.</summary>
        public ReportDocument OpenSubreport(string subreportName)
        {
            if (!string.Equals(subreportName, subreport.OwnName, StringComparison.OrdinalIgnoreCase))
                throw new ArgumentException("Invalid subreport name: " + subreportName);
            subreport.CheckLoaded();
            return subreport;
        }
    }

    public class SummaryInfo
    {
        public string ReportTitle { get; set; } = "";
        public string ReportComments { get; set; } = "";
    }

    public class PrintOptions
    {
        public string PrinterName { get; set; } = "";
    }
}
