// Stand-in for CrystalDecisions.Shared (parameter values, logon info, export options, enums): only the members the program calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;

namespace CrystalDecisions.Shared
{
    public enum OpenReportMethod { OpenReportByDefault, OpenReportByTempCopy }

    public enum DiscreteOrRangeKind { DiscreteValue, RangeValue, DiscreteAndRangeValue }

    // Values as the callers' comments give them: Exclusive = &H1, Inclusive = &H2.
    public enum RangeBoundType { NoBound = 0, BoundExclusive = 1, BoundInclusive = 2 }

    public enum ParameterValueKind { StringParameter, NumberParameter, DateParameter, DateTimeParameter, BooleanParameter }

    public enum ParameterType { ReportParameter, StoredProcedureParameter }

    public enum DefaultValueDisplayType { DescriptionAndValue, Description }

    public enum FieldKind { DatabaseField, ParameterField }

    public enum FieldValueType
    {
        StringField, NumberField, CurrencyField, BooleanField, DateField, DateTimeField,
        Int8sField, Int8uField, Int16sField, Int16uField, Int32sField, Int32uField
    }

    public enum ReportObjectKind { SubreportObject }

    public enum ExportFormatType
    {
        CrystalReport, PortableDocFormat, Excel, ExcelRecord, ExcelWorkbook, CharacterSeparatedValues,
        Text, TabSeperatedText, WordForWindows, RichText, EditableRTF, Xml
    }

    public enum ExportDestinationType { DiskFile }

    public enum CsvExportMode { Standard, Legacy }

    public enum CsvExportSectionsOption { Export, ExportIsolated, DoNotExport }

    public enum AreaSectionKind { ReportHeader = 1, PageHeader, GroupHeader, Detail, GroupFooter, PageFooter, ReportFooter }

    // ---------------------------------------------------------------- parameter values

    public abstract class ParameterValue
    {
        public string Description { get; set; }
        internal abstract bool SameAs(ParameterValue other);
    }

    public class ParameterDiscreteValue : ParameterValue
    {
        public object Value { get; set; }

        internal override bool SameAs(ParameterValue other)
        {
            var d = other as ParameterDiscreteValue;
            return d != null && string.Equals(Convert.ToString(Value, CultureInfo.InvariantCulture),
                                              Convert.ToString(d.Value, CultureInfo.InvariantCulture));
        }
    }

    public class ParameterRangeValue : ParameterValue
    {
        public object StartValue { get; set; }
        public object EndValue { get; set; }
        public RangeBoundType LowerBoundType { get; set; } = RangeBoundType.BoundInclusive;
        public RangeBoundType UpperBoundType { get; set; } = RangeBoundType.BoundInclusive;

        internal override bool SameAs(ParameterValue other)
        {
            var r = other as ParameterRangeValue;
            return r != null && Equals(Convert.ToString(StartValue), Convert.ToString(r.StartValue))
                && Equals(Convert.ToString(EndValue), Convert.ToString(r.EndValue))
                && LowerBoundType == r.LowerBoundType && UpperBoundType == r.UpperBoundType;
        }
    }

    /// <summary>A list of discrete and range values. Contains compares by value, not by reference.</summary>
    public class ParameterValues : IEnumerable<ParameterValue>
    {
        private readonly List<ParameterValue> items = new List<ParameterValue>();

        /// <summary>True marks an optional parameter as deliberately left without a value.</summary>
        public bool IsNoValue { get; set; }
        public int Count => items.Count;
        public ParameterValue this[int index] => items[index];

        public void Add(ParameterValue value) { items.Add(value); }
        public void Clear() { items.Clear(); }
        public bool Contains(ParameterValue value) { return items.Exists(v => v.SameAs(value)); }

        public IEnumerator<ParameterValue> GetEnumerator() { return items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return items.GetEnumerator(); }

        internal ParameterValues Copy()
        {
            var c = new ParameterValues { IsNoValue = IsNoValue };
            c.items.AddRange(items);
            return c;
        }
    }

    /// <summary>ReportDocument.ParameterFields item: a view of one parameter's current values.</summary>
    public class ParameterField
    {
        /// <summary>
        /// Unlike the library's ParameterField, which has a public constructor and settable Name
        /// and CurrentValues, this one can only be built inside this assembly and has no setters.
        /// CurrentValues calls the delegate on every read, so each read gets what the delegate
        /// returns at that moment rather than a value stored in the field.
        /// </summary>
        private readonly Func<ParameterValues> currentValues;
        internal ParameterField(string name, string reportName, Func<ParameterValues> currentValues)
        {
            Name = name; ReportName = reportName; this.currentValues = currentValues;
        }
        public string Name { get; }
        public string ReportName { get; }
        public ParameterValues CurrentValues => currentValues();
    }

    /// <summary>
    /// The library's ParameterFields can be created with new and filled with Add. This one has
    /// neither: it only wraps the list handed to its internal constructor, keeping that same list
    /// rather than a copy.
    /// </summary>
    public class ParameterFields : IEnumerable<ParameterField>
    {
        private readonly List<ParameterField> items;
        internal ParameterFields(List<ParameterField> items) { this.items = items; }
        public int Count => items.Count;
        public ParameterField this[int index] => items[index];
        public IEnumerator<ParameterField> GetEnumerator() { return items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    // ---------------------------------------------------------------- logon / connections

    public class NameValuePair2
    {
        public NameValuePair2(object name, object value) { Name = name; Value = value; }
        public object Name { get; set; }
        public object Value { get; set; }
    }

    public class NameValuePairs2 : IEnumerable<NameValuePair2>
    {
        private readonly List<NameValuePair2> items = new List<NameValuePair2>();
        public int Count => items.Count;
        public NameValuePair2 this[int index] => items[index];
        public void Add(NameValuePair2 pair) { items.Add(pair); }
        public IEnumerator<NameValuePair2> GetEnumerator() { return items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    /// <summary>The attributes of a data source connection (ConnectionInfo.Attributes.Collection).</summary>
    public class DbConnectionAttributes
    {
        public NameValuePairs2 Collection { get; } = new NameValuePairs2();
    }

    public class ConnectionInfo
    {
        public string ServerName { get; set; } = "";
        public string DatabaseName { get; set; } = "";
        public string UserID { get; set; }
        public string Password { get; set; }
        public bool IntegratedSecurity { get; set; }
        public DbConnectionAttributes Attributes { get; } = new DbConnectionAttributes();

        internal ConnectionInfo Copy()
        {
            var c = new ConnectionInfo
            {
                ServerName = ServerName, DatabaseName = DatabaseName, UserID = UserID,
                Password = Password, IntegratedSecurity = IntegratedSecurity
            };
            foreach (var p in Attributes.Collection) c.Attributes.Collection.Add(new NameValuePair2(p.Name, p.Value));
            return c;
        }
    }

    public class TableLogOnInfo
    {
        public ConnectionInfo ConnectionInfo { get; set; } = new ConnectionInfo();
        public string TableName { get; set; } = "";
    }

    /// <summary>The distinct connections of a report's tables (server, database, user, database type).</summary>
    public class DataSourceConnections : IEnumerable<ConnectionInfo>
    {
        private readonly List<ConnectionInfo> items;
        internal DataSourceConnections(List<ConnectionInfo> items) { this.items = items; }
        public int Count => items.Count;
        public ConnectionInfo this[int index] => items[index];
        public IEnumerator<ConnectionInfo> GetEnumerator() { return items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    // ---------------------------------------------------------------- export options

    public class DiskFileDestinationOptions
    {
        public string DiskFileName { get; set; }
    }

    /// <summary>Honoured by the stand-in export: Delimiter (quote around values), SeparatorText (between
    /// values) and ReportSectionsOption (Export/ExportIsolated put the title, parameter and formula lines
    /// before the data). The other options are stored only.</summary>
    public class CharacterSeparatedValuesFormatOptions
    {
        public string Delimiter { get; set; } = "\"";
        public string SeparatorText { get; set; } = ",";
        public CsvExportMode ExportMode { get; set; }
        public CsvExportSectionsOption ReportSectionsOption { get; set; } = CsvExportSectionsOption.DoNotExport;
        public CsvExportSectionsOption GroupSectionsOption { get; set; } = CsvExportSectionsOption.DoNotExport;
    }

    /// <summary>Stored only: the stand-in's data-only spreadsheet has no layout to apply them to.</summary>
    public class ExcelDataOnlyFormatOptions
    {
        public bool ExcelUseConstantColumnWidth { get; set; } = true;
        public AreaSectionKind ExcelAreaType { get; set; }
        public double ExcelConstantColumnWidth { get; set; }
        public bool ExportObjectFormatting { get; set; }
        public bool ExportImages { get; set; }
        public bool UseWorksheetFunctionsForSummaries { get; set; }
        public bool MaintainRelativeObjectPosition { get; set; }
        public bool MaintainColumnAlignment { get; set; }
        public bool ExportPageHeaderAndPageFooter { get; set; }
        public bool SimplifyPageHeaders { get; set; }
        public bool ShowGroupOutlines { get; set; }
    }

    /// <summary>UsePageRange/FirstPageNumber/LastPageNumber limit the PDF's pages; bookmarks are stored only.</summary>
    public class PdfFormatOptions
    {
        public bool UsePageRange { get; set; }
        public int FirstPageNumber { get; set; }
        public int LastPageNumber { get; set; }
        public bool CreateBookmarksFromGroupTree { get; set; }
    }

    public class ExportOptions
    {
        public ExportDestinationType ExportDestinationType { get; set; }
        public object ExportDestinationOptions { get; set; }
        public ExportFormatType ExportFormatType { get; set; }
        public object ExportFormatOptions { get; set; }

        public static DiskFileDestinationOptions CreateDiskFileDestinationOptions() { return new DiskFileDestinationOptions(); }
        public static CharacterSeparatedValuesFormatOptions CreateCharacterSeparatedValuesFormatOptions() { return new CharacterSeparatedValuesFormatOptions(); }
        public static ExcelDataOnlyFormatOptions CreateDataOnlyExcelFormatOptions() { return new ExcelDataOnlyFormatOptions(); }
        public static PdfFormatOptions CreatePdfFormatOptions() { return new PdfFormatOptions(); }
    }
}
