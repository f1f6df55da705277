// Stand-in for DevExpress.Web ASPxGridView: binds DataSource/DataSourceID, renders columns and rows as a <table>, and raises its events from postbacks (links call __doPostBack with the arguments listed below).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;
using DevExpress.Web.Data;

namespace DevExpress.Web
{
    // Markup:
    //   <dx:ASPxGridView ID="grid" runat="server" KeyFieldName="ID" DataSourceID="odsItems">
    //     <Columns>
    //       <dx:GridViewDataColumn FieldName="Name" Caption="Name" />
    //       <dx:GridViewCommandColumn Name="Edit" ShowEditButton="true" ShowNewButtonInHeader="true" ShowSelectCheckbox="true">
    //         <CustomButtons><dx:GridViewCommandColumnCustomButton ID="btnEdit" Text="Edit" /></CustomButtons>
    //       </dx:GridViewCommandColumn>
    //     </Columns>
    //     <SettingsPager PageSize="20" />
    //     <Templates><DetailRow> ...e.g. a detail grid... </DetailRow></Templates>
    //   </dx:ASPxGridView>
    // Postback arguments: btn:<buttonID>:<visibleIndex>, sort:<column index>, page:<page index>,
    // expand:<visibleIndex>, collapse:<visibleIndex>, edit:<visibleIndex>, delete:<visibleIndex>,
    // new, update, cancel. Selection check boxes post as <UniqueID>$sel (value = row key).
    // A visible index counts rows over all pages in the current sort order.
    public class ASPxGridView : ASPxWebControl, INamingContainer, IPostBackEventHandler, IPostBackDataHandler
    {
        private static readonly object CustomButtonCallbackKey = new object();
        private static readonly object ClientLayoutKey = new object();
        private static readonly object RowInsertingKey = new object();
        private static readonly object RowUpdatingKey = new object();
        private static readonly object RowValidatingKey = new object();
        private static readonly object StartRowEditingKey = new object();
        private static readonly object CellEditorInitializeKey = new object();
        private static readonly object BeforePerformDataSelectKey = new object();

        private readonly GridViewColumnCollection _columns = new GridViewColumnCollection();
        private readonly GridViewTemplates _templates = new GridViewTemplates();
        private readonly ASPxGridViewPagerSettings _pager = new ASPxGridViewPagerSettings();
        private readonly GridViewSelection _selection;

        private List<object> _data;          // sorted data items, when bound or selected in this request
        private bool _dataStale;             // a data source change happened after _data was read
        private bool _freshEdit;             // editing started in this request: editors take the row's values
        private Dictionary<GridViewColumn, string> _errors = new Dictionary<GridViewColumn, string>();
        private string _rowError = "";
        private readonly Dictionary<GridViewDataColumn, ASPxTextBox> _editors = new Dictionary<GridViewDataColumn, ASPxTextBox>();

        public ASPxGridView() { _selection = new GridViewSelection(this); }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public GridViewColumnCollection Columns { get { return _columns; } }

        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GridViewTemplates Templates { get { return _templates; } }

        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ASPxGridViewPagerSettings SettingsPager { get { return _pager; } }

        public GridViewSelection Selection { get { return _selection; } }

        public object DataSource { get; set; }

        public string DataSourceID
        {
            get { return (string)ViewState["DataSourceID"] ?? ""; }
            set { ViewState["DataSourceID"] = value; }
        }

        public string DataMember
        {
            get { return (string)ViewState["DataMember"] ?? ""; }
            set { ViewState["DataMember"] = value; }
        }

        public string KeyFieldName
        {
            // KeyFieldName is used as one field name everywhere in this stub. DevExpress also
            // accepts several key fields separated by semicolons, which this stub does not split.
            get { return (string)ViewState["KeyFieldName"] ?? ""; }
            set { ViewState["KeyFieldName"] = value; }
        }

        public int PageIndex
        {
            get { object o = ViewState["PageIndex"]; return o == null ? 0 : (int)o; }
            set { ViewState["PageIndex"] = Math.Max(0, value); }
        }

        private string SortField
        {
            get { return (string)ViewState["SortField"] ?? ""; }
            set { ViewState["SortField"] = value; }
        }

        private bool SortDescending
        {
            get { object o = ViewState["SortDesc"]; return o != null && (bool)o; }
            set { ViewState["SortDesc"] = value; }
        }

        // Key text of the row being edited; "" while a new row is edited; null when not editing.
        private string EditKey
        {
            get { return (string)ViewState["EditKey"]; }
            set { ViewState["EditKey"] = value; }
        }

        public bool IsNewRowEditing { get { return EditKey == ""; } }
        public bool IsEditing { get { return EditKey != null; } }

        // Stored as arrays (plain view state types); the getters return copies.
        internal List<string> SelectedKeys
        {
            get { return new List<string>((string[])ViewState["Selection"] ?? new string[0]); }
        }

        private List<object> ExpandedKeys
        {
            get { return new List<object>((object[])ViewState["Expanded"] ?? new object[0]); }
            set { ViewState["Expanded"] = value.ToArray(); }
        }

        internal static string KeyText(object key)
        {
            return key == null ? "" : Convert.ToString(key, CultureInfo.InvariantCulture);
        }

        internal void SetSelected(string key, bool selected)
        {
            List<string> keys = SelectedKeys;
            keys.Remove(key);
            if (selected) keys.Add(key);
            ViewState["Selection"] = keys.ToArray();
        }

        #region events
        public event ASPxGridViewCustomButtonCallbackEventHandler CustomButtonCallback
        {
            add { Events.AddHandler(CustomButtonCallbackKey, value); }
            remove { Events.RemoveHandler(CustomButtonCallbackKey, value); }
        }

        public event ASPxClientLayoutHandler ClientLayout
        {
            add { Events.AddHandler(ClientLayoutKey, value); }
            remove { Events.RemoveHandler(ClientLayoutKey, value); }
        }

        public event ASPxDataInsertingEventHandler RowInserting
        {
            add { Events.AddHandler(RowInsertingKey, value); }
            remove { Events.RemoveHandler(RowInsertingKey, value); }
        }

        public event ASPxDataUpdatingEventHandler RowUpdating
        {
            add { Events.AddHandler(RowUpdatingKey, value); }
            remove { Events.RemoveHandler(RowUpdatingKey, value); }
        }

        public event ASPxDataValidationEventHandler RowValidating
        {
            add { Events.AddHandler(RowValidatingKey, value); }
            remove { Events.RemoveHandler(RowValidatingKey, value); }
        }

        public event ASPxStartRowEditingEventHandler StartRowEditing
        {
            add { Events.AddHandler(StartRowEditingKey, value); }
            remove { Events.RemoveHandler(StartRowEditingKey, value); }
        }

        public event ASPxGridViewEditorEventHandler CellEditorInitialize
        {
            add { Events.AddHandler(CellEditorInitializeKey, value); }
            remove { Events.RemoveHandler(CellEditorInitializeKey, value); }
        }

        // Raised before rows are read from the DataSourceID data source.
        public event EventHandler BeforePerformDataSelect
        {
            add { Events.AddHandler(BeforePerformDataSelectKey, value); }
            remove { Events.RemoveHandler(BeforePerformDataSelectKey, value); }
        }
        #endregion

        #region data
        protected override void OnDataBinding(EventArgs e)
        {
            base.OnDataBinding(e);
            if (DataSource != null) SetData(DataHelper.Items(DataSource, DataMember));
            else if (DataSourceID.Length > 0) SelectData();
        }

        private void SelectData()
        {
            EventHandler handler = (EventHandler)Events[BeforePerformDataSelectKey];
            if (handler != null) handler(this, EventArgs.Empty);
            SetData(DataHelper.Select(this, DataSourceID, DataMember));
        }

        private void SetData(IEnumerable items)
        {
            List<object> list = items == null ? new List<object>() : items.Cast<object>().ToList();
            if (SortField.Length > 0)
            {
                string field = SortField;
                IComparer<object> cmp = new ValueComparer();
                list = (SortDescending ? list.OrderByDescending(i => DataHelper.Eval(i, field), cmp)
                                       : list.OrderBy(i => DataHelper.Eval(i, field), cmp)).ToList();
            }
            _data = list;
            _dataStale = false;
            ViewState["RowCount"] = list.Count;
        }

        // Reads DataSourceID rows when this request has none yet (or they changed).
        private bool EnsureData()
        {
            if ((_data == null || _dataStale) && DataSourceID.Length > 0 && DataSource == null) SelectData();
            return _data != null;
        }

        private sealed class ValueComparer : IComparer<object>
        {
            public int Compare(object x, object y)
            {
                if (x == null) return y == null ? 0 : -1;
                if (y == null) return 1;
                if (x.GetType() == y.GetType() && x is IComparable) return ((IComparable)x).CompareTo(y);
                return string.Compare(Convert.ToString(x, CultureInfo.CurrentCulture), Convert.ToString(y, CultureInfo.CurrentCulture), StringComparison.CurrentCulture);
            }
        }

        private string[] SnapshotFields
        {
            get
            {
                return new[] { KeyFieldName }.Concat(_columns.OfType<GridViewDataColumn>().Select(c => c.FieldName))
                    .Where(f => f.Length > 0).Distinct().ToArray();
            }
        }

        // One row: from this request's data or from the view state snapshot of the last page shown.
        private sealed class Row
        {
            public int VisibleIndex;
            public object Item;
            public Dictionary<string, object> Values;

            public object Get(string field)
            {
                if (Item != null) return DataHelper.Eval(Item, field);
                object v;
                return Values != null && Values.TryGetValue(field, out v) ? v : null;
            }
        }

        private int RowCount
        {
            get
            {
                if (_data != null) return _data.Count;
                object o = ViewState["RowCount"];
                return o == null ? 0 : (int)o;
            }
        }

        private int PageCount
        {
            get
            {
                int size = _pager.PageSize;
                return size <= 0 ? 1 : Math.Max(1, (RowCount + size - 1) / size);
            }
        }

        private List<Row> PageRows()
        {
            List<Row> rows = new List<Row>();
            if (_data != null)
            {
                int size = _pager.PageSize;
                if (PageIndex >= PageCount) PageIndex = PageCount - 1;
                int start = size <= 0 ? 0 : PageIndex * size;
                int end = size <= 0 ? _data.Count : Math.Min(_data.Count, start + size);
                for (int i = start; i < end; i++) rows.Add(new Row { VisibleIndex = i, Item = _data[i] });
                return rows;
            }
            object[] snap = (object[])ViewState["Rows"];
            if (snap == null) return rows;
            string[] fields = (string[])snap[0];
            foreach (object[] r in (object[])snap[1])
            {
                Dictionary<string, object> values = new Dictionary<string, object>();
                for (int f = 0; f < fields.Length; f++) values[fields[f]] = r[f + 1];
                rows.Add(new Row { VisibleIndex = (int)r[0], Values = values });
            }
            return rows;
        }

        private Row FindRow(int visibleIndex)
        {
            if (EnsureData()) return visibleIndex >= 0 && visibleIndex < _data.Count ? new Row { VisibleIndex = visibleIndex, Item = _data[visibleIndex] } : null;
            return PageRows().FirstOrDefault(r => r.VisibleIndex == visibleIndex);
        }

        private Row FindRowByKey(string key)
        {
            if (EnsureData())
            {
                for (int i = 0; i < _data.Count; i++)
                    if (KeyText(DataHelper.Eval(_data[i], KeyFieldName)) == key) return new Row { VisibleIndex = i, Item = _data[i] };
                return null;
            }
            return PageRows().FirstOrDefault(r => KeyText(r.Get(KeyFieldName)) == key);
        }

        // One field: its value; several: an object array.
        public object GetRowValues(int visibleIndex, params string[] fieldNames)
        {
            Row row = FindRow(visibleIndex);
            if (row == null) return null;
            return Values(row, fieldNames);
        }

        private static object Values(Row row, string[] fieldNames)
        {
            if (fieldNames.Length == 1) return row.Get(fieldNames[0]);
            return fieldNames.Select(f => row.Get(f)).ToArray();
        }

        public List<object> GetSelectedFieldValues(params string[] fieldNames)
        {
            HashSet<string> selected = new HashSet<string>(SelectedKeys);
            IEnumerable<Row> rows = EnsureData()
                ? _data.Select((item, i) => new Row { VisibleIndex = i, Item = item })
                : PageRows();
            return rows.Where(r => selected.Contains(KeyText(r.Get(KeyFieldName)))).Select(r => Values(r, fieldNames)).ToList();
        }

        // The key of the master row whose detail row holds this grid.
        public object GetMasterRowKeyValue()
        {
            for (Control c = Parent; c != null; c = c.Parent)
            {
                GridViewDetailRowTemplateContainer container = c as GridViewDetailRowTemplateContainer;
                if (container != null) return container.KeyValue;
            }
            return null;
        }
        #endregion

        #region layout
        private const string LayoutPrefix = "dxgvlayout1";

        // page index | page size | sort field | descending | indexes of hidden columns
        public string SaveClientLayout()
        {
            string hidden = string.Join(",", _columns.Select((c, i) => c.Visible ? null : i.ToString(CultureInfo.InvariantCulture)).Where(s => s != null));
            return string.Join("|", LayoutPrefix, PageIndex.ToString(CultureInfo.InvariantCulture),
                _pager.PageSize.ToString(CultureInfo.InvariantCulture), SortField, SortDescending ? "1" : "0", hidden);
        }

        // Layouts not written by SaveClientLayout are ignored.
        public void LoadClientLayout(string layoutData)
        {
            string[] parts = (layoutData ?? "").Split('|');
            if (parts.Length != 6 || parts[0] != LayoutPrefix) return;
            int page, size;
            if (!int.TryParse(parts[1], NumberStyles.Integer, CultureInfo.InvariantCulture, out page)
                || !int.TryParse(parts[2], NumberStyles.Integer, CultureInfo.InvariantCulture, out size)) return;
            PageIndex = page;
            _pager.PageSize = size;
            SortField = parts[3];
            SortDescending = parts[4] == "1";
            HashSet<string> hidden = new HashSet<string>(parts[5].Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
            for (int i = 0; i < _columns.Count; i++) _columns[i].Visible = !hidden.Contains(i.ToString(CultureInfo.InvariantCulture));
            if (_data != null) SetData(_data);
        }

        private void RaiseClientLayout(ClientLayoutMode mode)
        {
            ASPxClientLayoutHandler handler = (ASPxClientLayoutHandler)Events[ClientLayoutKey];
            if (handler == null) return;
            ASPxClientLayoutArgs args = new ASPxClientLayoutArgs(mode, mode == ClientLayoutMode.Saving ? SaveClientLayout() : "");
            handler(this, args);
            if (mode == ClientLayoutMode.Loading && !string.IsNullOrEmpty(args.LayoutData)) LoadClientLayout(args.LayoutData);
        }
        #endregion

        #region life cycle
        protected override void TrackViewState()
        {
            base.TrackViewState();
            foreach (IStateManager c in _columns) c.TrackViewState();
        }

        protected override object SaveViewState()
        {
            object[] cols = _columns.Select(c => ((IStateManager)c).SaveViewState()).ToArray();
            return new object[] { base.SaveViewState(), cols };
        }

        protected override void LoadViewState(object savedState)
        {
            object[] pair = savedState as object[];
            if (pair == null) { base.LoadViewState(savedState); return; }
            base.LoadViewState(pair[0]);
            object[] cols = (object[])pair[1];
            for (int i = 0; i < cols.Length && i < _columns.Count; i++)
                if (cols[i] != null) ((IStateManager)_columns[i]).LoadViewState(cols[i]);
        }

        // The layout is offered to the page on every request (after Page_Load).
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            RaiseClientLayout(ClientLayoutMode.Loading);
        }

        protected override void CreateChildControls()
        {
            Controls.Clear();
            _editors.Clear();
            if (_templates.DetailRow != null)
            {
                List<object> expanded = ExpandedKeys;
                for (int i = 0; i < expanded.Count; i++)
                {
                    GridViewDetailRowTemplateContainer container = new GridViewDetailRowTemplateContainer(this, expanded[i]);
                    container.ID = "dr" + i.ToString(CultureInfo.InvariantCulture);
                    _templates.DetailRow.InstantiateIn(container);
                    Controls.Add(container);
                }
            }
            if (IsEditing) CreateEditors();
        }

        private void CreateEditors()
        {
            // Row values are read only when editing starts (later requests keep the editors' own
            // values), so no data select happens while post data is being loaded.
            Row row = _freshEdit && !IsNewRowEditing ? FindRowByKey(EditKey) : null;
            ASPxGridViewEditorEventHandler handler = (ASPxGridViewEditorEventHandler)Events[CellEditorInitializeKey];
            int n = 0;
            foreach (GridViewDataColumn col in EditableColumns())
            {
                // Every editable column gets an ASPxTextBox here, whatever its column type.
                // DevExpress picks the editor from the column class, for example a combo box for
                // GridViewDataComboBoxColumn.
                ASPxTextBox editor = new ASPxTextBox { ID = "ed" + (n++).ToString(CultureInfo.InvariantCulture) };
                Controls.Add(editor);
                object value = row == null ? null : row.Get(col.FieldName);
                if (row != null) editor.Text = value == null ? "" : Convert.ToString(value, CultureInfo.CurrentCulture);
                _editors[col] = editor;
                if (handler != null) handler(this, new ASPxGridViewEditorEventArgs(col, row == null ? -1 : row.VisibleIndex, editor, IsNewRowEditing ? null : (object)EditKey, value));
            }
        }

        private IEnumerable<GridViewDataColumn> EditableColumns()
        {
            return _columns.OfType<GridViewDataColumn>().Where(c => c.Visible && !c.ReadOnly && c.FieldName.Length > 0);
        }

        protected override void OnPreRender(EventArgs e)
        {
            if (DataSourceID.Length > 0 && DataSource == null && (_data == null || _dataStale)) SelectData();
            base.OnPreRender(e);
            EnsureChildControls();
            RequirePostBackScript();
            if (Page != null && _columns.OfType<GridViewCommandColumn>().Any(c => c.Visible && c.ShowSelectCheckbox)) Page.RegisterRequiresPostBack(this);
            if (_data != null)
            {
                List<Row> rows = PageRows();
                string[] fields = SnapshotFields;
                object[] snap = rows.Select(r => (object)new object[] { r.VisibleIndex }.Concat(fields.Select(f => DataHelper.Storable(r.Get(f)))).ToArray()).ToArray();
                ViewState["Rows"] = new object[] { fields, snap };
            }
        }
        #endregion

        #region postback
        /// <summary>
        /// Grid links post the whole page back to this handler. By default the DevExpress grid runs
        /// paging, sorting, editing and CustomButtonCallback through callbacks, without a full page
        /// postback.
        /// </summary>
        void IPostBackEventHandler.RaisePostBackEvent(string eventArgument)
        {
            string[] parts = (eventArgument ?? "").Split(':');
            int n;
            int.TryParse(parts.Length > 1 ? parts[parts.Length - 1] : "", NumberStyles.Integer, CultureInfo.InvariantCulture, out n);
            switch (parts[0])
            {
                case "btn":
                    if (parts.Length != 3) return;
                    ASPxGridViewCustomButtonCallbackEventHandler cb = (ASPxGridViewCustomButtonCallbackEventHandler)Events[CustomButtonCallbackKey];
                    if (cb != null) cb(this, new ASPxGridViewCustomButtonCallbackEventArgs(parts[1], n));
                    break;
                case "sort":
                    if (n < 0 || n >= _columns.Count || !(_columns[n] is GridViewDataColumn)) return;
                    string field = ((GridViewDataColumn)_columns[n]).FieldName;
                    SortDescending = SortField == field && !SortDescending;
                    SortField = field;
                    LayoutChanged();
                    break;
                case "page":
                    PageIndex = n;
                    LayoutChanged();
                    break;
                case "expand":
                case "collapse":
                    Row row = FindRow(n);
                    if (row == null) return;
                    object key = row.Get(KeyFieldName);
                    List<object> expanded = ExpandedKeys;
                    expanded.RemoveAll(k => KeyText(k) == KeyText(key));
                    if (parts[0] == "expand") expanded.Add(DataHelper.Storable(key));
                    ExpandedKeys = expanded;
                    ChildControlsCreated = false;
                    break;
                case "edit":
                    Row editRow = FindRow(n);
                    if (editRow != null) StartEdit(KeyText(editRow.Get(KeyFieldName)), editRow.Get(KeyFieldName));
                    break;
                case "new":
                    StartEdit("", null);
                    break;
                case "cancel":
                    EndEdit();
                    break;
                case "update":
                    UpdateEdit();
                    break;
                // No RowDeleting event is raised here. The row is removed only through the
                // DataSourceID view, and without a DataSourceID nothing happens. DevExpress raises
                // RowDeleting first, and its handler can cancel the delete or do it itself.
                case "delete":
                    Row del = FindRow(n);
                    if (del != null && DataSourceID.Length > 0)
                    {
                        OrderedDictionary keys = new OrderedDictionary { { KeyFieldName, del.Get(KeyFieldName) } };
                        DataHelper.View(this, DataSourceID, DataMember).Delete(keys, OldValues(del), (count, ex) => ex == null);
                        _dataStale = true;
                    }
                    break;
            }
        }

        private void LayoutChanged()
        {
            ExpandedKeys = new List<object>();
            ChildControlsCreated = false;
            if (_data != null) SetData(_data);
            RaiseClientLayout(ClientLayoutMode.Saving);
        }

        /// <summary>
        /// Starting a new row raises no event in this stub, since it has no InitNewRow event.
        /// DevExpress raises InitNewRow so that default values can be set for the new row.
        /// </summary>
        private void StartEdit(string keyText, object key)
        {
            ASPxStartRowEditingEventHandler handler = (ASPxStartRowEditingEventHandler)Events[StartRowEditingKey];
            if (keyText.Length > 0 && handler != null)
            {
                ASPxStartRowEditingEventArgs args = new ASPxStartRowEditingEventArgs(key);
                handler(this, args);
                if (args.Cancel) return;
            }
            EditKey = keyText;
            _freshEdit = true;
            _errors.Clear();
            _rowError = "";
            ChildControlsCreated = false;
        }

        private void EndEdit()
        {
            EditKey = null;
            _errors.Clear();
            _rowError = "";
            ChildControlsCreated = false;
        }

        private OrderedDictionary OldValues(Row row)
        {
            OrderedDictionary values = new OrderedDictionary();
            foreach (GridViewDataColumn col in _columns.OfType<GridViewDataColumn>())
                if (col.FieldName.Length > 0 && !values.Contains(col.FieldName)) values[col.FieldName] = row == null ? null : row.Get(col.FieldName);
            return values;
        }

        private OrderedDictionary EditorValues()
        {
            EnsureChildControls();
            OrderedDictionary values = new OrderedDictionary();
            foreach (KeyValuePair<GridViewDataColumn, ASPxTextBox> pair in _editors)
                values[pair.Key.FieldName] = pair.Value.Text.Length == 0 ? null : pair.Value.Text;
            return values;
        }

        // Raises RowValidating with the editors' values; errors keep the row in edit mode.
        public void DoRowValidation()
        {
            if (!IsEditing) return;
            Row row = IsNewRowEditing ? null : FindRowByKey(EditKey);
            Validate(row, Keys(row), EditorValues());
        }

        private OrderedDictionary Keys(Row row)
        {
            OrderedDictionary keys = new OrderedDictionary();
            if (row != null && KeyFieldName.Length > 0) keys[KeyFieldName] = row.Get(KeyFieldName);
            return keys;
        }

        private bool Validate(Row row, OrderedDictionary keys, OrderedDictionary newValues)
        {
            ASPxDataValidationEventArgs args = new ASPxDataValidationEventArgs(IsNewRowEditing, keys, OldValues(row), newValues);
            ASPxDataValidationEventHandler handler = (ASPxDataValidationEventHandler)Events[RowValidatingKey];
            if (handler != null) handler(this, args);
            _errors = args.Errors;
            _rowError = args.RowError ?? "";
            return !args.HasErrors;
        }

        private void UpdateEdit()
        {
            if (!IsEditing) return;
            bool isNew = IsNewRowEditing;
            Row row = isNew ? null : FindRowByKey(EditKey);
            OrderedDictionary keys = Keys(row);
            OrderedDictionary newValues = EditorValues();
            if (!Validate(row, keys, newValues)) return;
            DataSourceView view = DataSourceID.Length > 0 ? DataHelper.View(this, DataSourceID, DataMember) : null;
            if (isNew)
            {
                ASPxDataInsertingEventArgs args = new ASPxDataInsertingEventArgs(newValues);
                ASPxDataInsertingEventHandler handler = (ASPxDataInsertingEventHandler)Events[RowInsertingKey];
                if (handler != null) handler(this, args);
                if (args.Cancel) return;
                if (view != null) view.Insert(args.NewValues, (count, ex) => ex == null);
            }
            else
            {
                ASPxDataUpdatingEventArgs args = new ASPxDataUpdatingEventArgs(keys, OldValues(row), newValues);
                ASPxDataUpdatingEventHandler handler = (ASPxDataUpdatingEventHandler)Events[RowUpdatingKey];
                if (handler != null) handler(this, args);
                if (args.Cancel) return;
                if (view != null) view.Update(args.Keys, args.NewValues, args.OldValues, (count, ex) => ex == null);
            }
            _dataStale = true;
            EndEdit();
        }

        // Selection check boxes of the rows last shown.
        bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            HashSet<string> posted = new HashSet<string>(postCollection.GetValues(UniqueID + IdSeparator + "sel") ?? new string[0]);
            bool changed = false;
            foreach (Row row in PageRows())
            {
                string key = KeyText(row.Get(KeyFieldName));
                bool sel = posted.Contains(key);
                if (SelectedKeys.Contains(key) == sel) continue;
                SetSelected(key, sel);
                changed = true;
            }
            return changed;
        }

        void IPostBackDataHandler.RaisePostDataChangedEvent() { }
        #endregion

        #region rendering
        private string PostBackLink(string argument)
        {
            return Page.ClientScript.GetPostBackClientHyperlink(this, argument);
        }

        private void RenderLink(HtmlTextWriter writer, string text, string argument)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Href, PostBackLink(argument));
            writer.RenderBeginTag(HtmlTextWriterTag.A);
            writer.WriteEncodedText(text);
            writer.RenderEndTag();
            writer.Write(" ");
        }

        private static string Invariant(int i) { return i.ToString(CultureInfo.InvariantCulture); }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            RenderCallbackError(writer);
            List<GridViewColumn> visible = _columns.Where(c => c.Visible).ToList();
            bool detail = _templates.DetailRow != null;
            int span = visible.Count + (detail ? 1 : 0);
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "dxgvTable");
            writer.RenderBeginTag(HtmlTextWriterTag.Table);

            writer.RenderBeginTag(HtmlTextWriterTag.Tr);
            if (detail) { writer.RenderBeginTag(HtmlTextWriterTag.Th); writer.RenderEndTag(); }
            foreach (GridViewColumn col in visible)
            {
                writer.RenderBeginTag(HtmlTextWriterTag.Th);
                GridViewDataColumn data = col as GridViewDataColumn;
                GridViewCommandColumn command = col as GridViewCommandColumn;
                if (data != null && data.FieldName.Length > 0)
                {
                    string mark = SortField == data.FieldName ? (SortDescending ? " \u25BC" : " \u25B2") : "";
                    RenderLink(writer, data.HeaderText + mark, "sort:" + Invariant(_columns.IndexOf(col)));
                }
                else writer.WriteEncodedText(col.HeaderText);
                if (command != null && command.ShowNewButtonInHeader && !IsEditing) RenderLink(writer, "New", "new");
                writer.RenderEndTag();
            }
            writer.RenderEndTag();

            if (IsNewRowEditing) RenderEditRow(writer, visible, detail, span, null);
            List<Row> rows = PageRows();
            if (rows.Count == 0 && !IsNewRowEditing)
            {
                writer.RenderBeginTag(HtmlTextWriterTag.Tr);
                writer.AddAttribute(HtmlTextWriterAttribute.Colspan, Invariant(Math.Max(1, span)));
                writer.RenderBeginTag(HtmlTextWriterTag.Td);
                writer.Write("No data to display");
                writer.RenderEndTag();
                writer.RenderEndTag();
            }
            HashSet<string> selected = new HashSet<string>(SelectedKeys);
            foreach (Row row in rows)
            {
                string key = KeyText(row.Get(KeyFieldName));
                if (IsEditing && !IsNewRowEditing && key == EditKey) { RenderEditRow(writer, visible, detail, span, key); continue; }
                bool expanded = ExpandedKeys.Any(k => KeyText(k) == key);
                if (selected.Contains(key)) writer.AddAttribute(HtmlTextWriterAttribute.Class, "dxgvSelectedRow");
                writer.RenderBeginTag(HtmlTextWriterTag.Tr);
                if (detail)
                {
                    writer.RenderBeginTag(HtmlTextWriterTag.Td);
                    RenderLink(writer, expanded ? "-" : "+", (expanded ? "collapse:" : "expand:") + Invariant(row.VisibleIndex));
                    writer.RenderEndTag();
                }
                foreach (GridViewColumn col in visible)
                {
                    writer.RenderBeginTag(HtmlTextWriterTag.Td);
                    GridViewDataColumn data = col as GridViewDataColumn;
                    if (data != null) writer.WriteEncodedText(Convert.ToString(row.Get(data.FieldName), CultureInfo.CurrentCulture));
                    GridViewCommandColumn command = col as GridViewCommandColumn;
                    if (command != null) RenderCommands(writer, command, row, key, selected.Contains(key));
                    writer.RenderEndTag();
                }
                writer.RenderEndTag();
                if (expanded) RenderDetailRow(writer, key, span);
            }

            if (_pager.PageSize > 0 && PageCount > 1)
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "dxgvPager");
                writer.RenderBeginTag(HtmlTextWriterTag.Tr);
                writer.AddAttribute(HtmlTextWriterAttribute.Colspan, Invariant(span));
                writer.RenderBeginTag(HtmlTextWriterTag.Td);
                if (PageIndex > 0) { RenderLink(writer, "\u00AB", "page:0"); RenderLink(writer, "\u2039", "page:" + Invariant(PageIndex - 1)); }
                writer.WriteEncodedText("Page " + Invariant(PageIndex + 1) + " of " + Invariant(PageCount) + " ");
                if (PageIndex < PageCount - 1) { RenderLink(writer, "\u203A", "page:" + Invariant(PageIndex + 1)); RenderLink(writer, "\u00BB", "page:" + Invariant(PageCount - 1)); }
                writer.RenderEndTag();
                writer.RenderEndTag();
            }
            writer.RenderEndTag();
        }

        private void RenderCommands(HtmlTextWriter writer, GridViewCommandColumn command, Row row, string key, bool selected)
        {
            string vi = Invariant(row.VisibleIndex);
            if (command.ShowSelectCheckbox) RenderSelectCheckbox(writer, key, selected);
            if (command.ShowEditButton && !IsEditing) RenderLink(writer, "Edit", "edit:" + vi);
            if (command.ShowDeleteButton && !IsEditing) RenderLink(writer, "Delete", "delete:" + vi);
            foreach (GridViewCommandColumnCustomButton b in command.CustomButtons)
                RenderLink(writer, string.IsNullOrEmpty(b.Text) ? b.ID : b.Text, "btn:" + b.ID + ":" + vi);
        }

        private void RenderSelectCheckbox(HtmlTextWriter writer, string key, bool selected)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "checkbox");
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID + IdSeparator + "sel");
            writer.AddAttribute(HtmlTextWriterAttribute.Value, key);
            if (selected) writer.AddAttribute(HtmlTextWriterAttribute.Checked, "checked");
            writer.RenderBeginTag(HtmlTextWriterTag.Input);
            writer.RenderEndTag();
            writer.Write(" ");
        }

        /// <summary>
        /// The stub draws the edited row inline, with one text box per cell. The DevExpress grid's
        /// default editing mode is EditForm, which shows a separate edit form in place of the row.
        /// </summary>
        private void RenderEditRow(HtmlTextWriter writer, List<GridViewColumn> visible, bool detail, int span, string key)
        {
            EnsureChildControls();
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "dxgvEditRow");
            writer.RenderBeginTag(HtmlTextWriterTag.Tr);
            if (detail) { writer.RenderBeginTag(HtmlTextWriterTag.Td); writer.RenderEndTag(); }
            foreach (GridViewColumn col in visible)
            {
                writer.RenderBeginTag(HtmlTextWriterTag.Td);
                GridViewDataColumn data = col as GridViewDataColumn;
                ASPxTextBox editor;
                if (data != null && _editors.TryGetValue(data, out editor))
                {
                    editor.RenderControl(writer);
                    string error;
                    if (_errors.TryGetValue(col, out error) && editor.ValidationSettings.Display != Display.None)
                    {
                        writer.AddAttribute(HtmlTextWriterAttribute.Class, "dxgvError");
                        writer.RenderBeginTag(HtmlTextWriterTag.Span);
                        writer.WriteEncodedText(" " + error);
                        writer.RenderEndTag();
                    }
                }
                GridViewCommandColumn command = col as GridViewCommandColumn;
                if (command != null)
                {
                    if (key != null && command.ShowSelectCheckbox) RenderSelectCheckbox(writer, key, SelectedKeys.Contains(key));
                    RenderLink(writer, "Update", "update");
                    RenderLink(writer, "Cancel", "cancel");
                }
                writer.RenderEndTag();
            }
            writer.RenderEndTag();
            if (_rowError.Length > 0)
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "dxgvError");
                writer.RenderBeginTag(HtmlTextWriterTag.Tr);
                writer.AddAttribute(HtmlTextWriterAttribute.Colspan, Invariant(span));
                writer.RenderBeginTag(HtmlTextWriterTag.Td);
                writer.WriteEncodedText(_rowError);
                writer.RenderEndTag();
                writer.RenderEndTag();
            }
        }

        private void RenderDetailRow(HtmlTextWriter writer, string key, int span)
        {
            GridViewDetailRowTemplateContainer container = Controls.OfType<GridViewDetailRowTemplateContainer>().FirstOrDefault(c => KeyText(c.KeyValue) == key);
            if (container == null) return;
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "dxgvDetailRow");
            writer.RenderBeginTag(HtmlTextWriterTag.Tr);
            writer.AddAttribute(HtmlTextWriterAttribute.Colspan, Invariant(span));
            writer.RenderBeginTag(HtmlTextWriterTag.Td);
            container.RenderControl(writer);
            writer.RenderEndTag();
            writer.RenderEndTag();
        }
        #endregion
    }
}
