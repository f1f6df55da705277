// Stand-in for DevExpress.Web grid columns (GridViewColumn, GridViewDataColumn, GridViewCommandColumn with custom buttons), the column collection, templates, pager settings, selection and ASPxGridViewExporter.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Web.UI;

namespace DevExpress.Web
{
    public abstract class GridViewColumn : IStateManager
    {
        private readonly StateBag _state = new StateBag();

        protected StateBag ViewState { get { return _state; } }

        public string Name
        {
            get { return (string)_state["Name"] ?? ""; }
            set { _state["Name"] = value; }
        }

        public string Caption
        {
            get { return (string)_state["Caption"] ?? ""; }
            set { _state["Caption"] = value; }
        }

        public bool Visible
        {
            get { object o = _state["Visible"]; return o == null || (bool)o; }
            set { _state["Visible"] = value; }
        }

        internal virtual string HeaderText { get { return Caption; } }

        bool IStateManager.IsTrackingViewState { get { return ((IStateManager)_state).IsTrackingViewState; } }
        void IStateManager.TrackViewState() { ((IStateManager)_state).TrackViewState(); }
        object IStateManager.SaveViewState() { return ((IStateManager)_state).SaveViewState(); }
        void IStateManager.LoadViewState(object state) { ((IStateManager)_state).LoadViewState(state); }
    }

    public class GridViewDataColumn : GridViewColumn
    {
        public string FieldName
        {
            get { return (string)ViewState["FieldName"] ?? ""; }
            set { ViewState["FieldName"] = value; }
        }

        // Not edited in the edit row.
        public bool ReadOnly
        {
            get { object o = ViewState["ReadOnly"]; return o != null && (bool)o; }
            set { ViewState["ReadOnly"] = value; }
        }

        internal override string HeaderText { get { return Caption.Length > 0 ? Caption : FieldName; } }
    }

    public class GridViewCommandColumnCustomButton
    {
        public string ID { get; set; }
        public string Text { get; set; }
    }

    // Links per row: custom buttons, Edit, Delete, a selection check box; New in the header.
    public class GridViewCommandColumn : GridViewColumn
    {
        private readonly List<GridViewCommandColumnCustomButton> _buttons = new List<GridViewCommandColumnCustomButton>();

        /// <summary>
        /// A plain List here, whereas DevExpress types CustomButtons as
        /// GridViewCommandColumnCustomButtonCollection.
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<GridViewCommandColumnCustomButton> CustomButtons { get { return _buttons; } }

        public bool ShowNewButtonInHeader { get; set; }
        public bool ShowEditButton { get; set; }
        public bool ShowDeleteButton { get; set; }
        public bool ShowSelectCheckbox { get; set; }
    }

    // Columns("x") finds a column by Name, then FieldName, then Caption.
    public class GridViewColumnCollection : System.Collections.ObjectModel.Collection<GridViewColumn>
    {
        public GridViewColumn this[string name]
        {
            get
            {
                return this.FirstOrDefault(c => c.Name == name)
                    ?? this.OfType<GridViewDataColumn>().FirstOrDefault(c => c.FieldName == name)
                    ?? this.FirstOrDefault(c => c.Caption == name);
            }
        }
    }

    public class GridViewTemplates
    {
        // Shown under an expanded row; the controls in it reach the row's key through
        // ASPxGridView.GetMasterRowKeyValue (e.g. a detail grid's BeforePerformDataSelect).
        [PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(GridViewDetailRowTemplateContainer))]
        public ITemplate DetailRow { get; set; }
    }

    public class GridViewDetailRowTemplateContainer : Control, INamingContainer
    {
        internal GridViewDetailRowTemplateContainer(ASPxGridView grid, object keyValue)
        {
            Grid = grid;
            KeyValue = keyValue;
        }
        public ASPxGridView Grid { get; private set; }
        public object KeyValue { get; private set; }
    }

    // PageSize 0 shows all rows.
    public class ASPxGridViewPagerSettings
    {
        public int PageSize { get; set; } = 10;
    }

    /// <summary>
    /// Only Count and SelectRowByKey are given here; DevExpress's GridViewSelection also has
    /// members such as SelectRow, UnselectRowByKey, UnselectAll and IsRowSelected.
    /// </summary>
    public class GridViewSelection
    {
        private readonly ASPxGridView _grid;

        internal GridViewSelection(ASPxGridView grid) { _grid = grid; }

        public int Count { get { return _grid.SelectedKeys.Count; } }

        public void SelectRowByKey(object keyValue) { _grid.SetSelected(ASPxGridView.KeyText(keyValue), true); }
    }

    // Names the grid (GridViewID) whose rows an export writes; renders nothing.
    public class ASPxGridViewExporter : Control
    {
        /// <summary>
        /// This stub has no export methods, unlike DevExpress's exporter, which writes the grid's
        /// rows through methods such as WriteXlsToResponse, WritePdfToResponse and
        /// WriteCsvToResponse.
        /// </summary>
        public string GridViewID { get; set; }
    }
}
