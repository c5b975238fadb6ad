// Stand-in for DevExpress.XtraGrid.GridControl and its views (DevExpress.XtraGrid assembly). GridControl is a
// stock DataGridView; its GridView turns the GridColumns into DataGridView columns (the cell editor chosen
// from ColumnEdit), maps row handles to row indexes and raises its events from the DataGridView's.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Drawing;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

namespace DevExpress.XtraGrid
{
    public class ViewCollection : System.Collections.ObjectModel.Collection<BaseView>
    {
        public void AddRange(BaseView[] views) { foreach (var v in views) Add(v); }
    }

    public class GridControl : DataGridView
    {
        /// <summary>The handle of the row where new records are typed.</summary>
        public const int NewItemRowHandle = int.MinValue + 1;
        public const int InvalidRowHandle = int.MinValue;
        public const int AutoFilterRowHandle = int.MinValue + 2;

        private BaseView _mainView;

        public GridControl()
        {
            AutoGenerateColumns = false;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            MultiSelect = false;
            BackgroundColor = SystemColors.Window;
            RowHeadersWidth = 24;
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
        }

        public BaseView MainView
        {
            get => _mainView;
            set { _mainView = value; if (value != null && value.GridControl != this) value.GridControl = this; }
        }

        public BaseView DefaultView => _mainView;
        public GridView FocusedView => _mainView as GridView;
        public ViewCollection ViewCollection { get; } = new ViewCollection();
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public ControlNavigator EmbeddedNavigator { get; } = new ControlNavigator();
        public bool UseEmbeddedNavigator { get; set; }
        public bool ShowOnlyPredefinedDetails { get; set; }

        public new object DataSource
        {
            get => base.DataSource;
            set
            {
                var view = _mainView as GridView;
                if (view != null && view.Columns.Count == 0 && view.OptionsBehavior.AutoPopulateColumns)
                {
                    base.DataSource = value;
                    view.PopulateColumns();
                }
                else base.DataSource = value;
                view?.ApplySort();
            }
        }

        public string DataMember { get => base.DataMember; set => base.DataMember = value; }

        public void ForceInitialize() => (_mainView as GridView)?.SyncColumns();
        public void RefreshDataSource() { (BindingContext?[base.DataSource] as CurrencyManager)?.Refresh(); Invalidate(); }
        public void BeginUpdate() => SuspendLayout();
        public void EndUpdate() { ResumeLayout(); Invalidate(); }
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public abstract class BaseView : Component, ISupportInitialize
    {
        private GridControl _grid;
        public string Name { get; set; } = string.Empty;
        public object Tag { get; set; }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();

        public GridControl GridControl
        {
            get => _grid;
            set
            {
                if (_grid == value) return;
                if (_grid != null) Detach(_grid);
                _grid = value;
                if (value != null)
                {
                    if (value.MainView == null) value.MainView = this;
                    Attach(value);
                }
            }
        }

        public object DataSource => _grid?.DataSource;
        protected abstract void Attach(GridControl grid);
        protected abstract void Detach(GridControl grid);
        public virtual void BeginInit() { }
        public virtual void EndInit() { }
        public virtual void BeginUpdate() => _grid?.SuspendLayout();
        public virtual void EndUpdate() { _grid?.ResumeLayout(); _grid?.Invalidate(); }
        public virtual void RefreshData() { _grid?.Refresh(); }
        public void LayoutChanged() => _grid?.Invalidate();
        public void Invalidate() => _grid?.Invalidate();
        public bool IsFocusedView => _grid != null && _grid.ContainsFocus;
        public DevExpress.XtraGrid.Views.Base.ViewInfo.BaseViewInfo GetViewInfo() => GetViewInfoCore();
        protected abstract DevExpress.XtraGrid.Views.Base.ViewInfo.BaseViewInfo GetViewInfoCore();
        public void Focus() => _grid?.Focus();
    }

    /// <summary>A view of columns and rows (GridView is the one in use).</summary>
    public abstract class ColumnView : BaseView
    {
        public abstract GridColumn FocusedColumn { get; set; }
        public abstract int FocusedRowHandle { get; set; }
        public abstract object GetRow(int rowHandle);
        public abstract object GetRowCellValue(int rowHandle, GridColumn column);
        public abstract void SetRowCellValue(int rowHandle, GridColumn column, object value);
        public abstract int[] GetSelectedRows();
    }
}

namespace DevExpress.XtraGrid.Views.Base.ViewInfo
{
    public class BaseViewInfo
    {
        public Rectangle Bounds { get; set; }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    using DevExpress.XtraGrid.Views.Base;

    public class GridView : ColumnView
    {
        private int _lastRowHandle = GridControl.InvalidRowHandle;
        private GridColumn _lastColumn;
        private int _updating;

        public GridView()
        {
            Columns = new GridColumnCollection(this);
            OptionsView.Changed += (s, e) => ApplyOptions();
            OptionsBehavior.Changed += (s, e) => ApplyOptions();
            OptionsCustomization.Changed += (s, e) => ApplyOptions();
            OptionsSelection.Changed += (s, e) => ApplyOptions();
            SortInfo.Changed += (s, e) => ApplySort();
        }

        public GridView(GridControl grid) : this() { GridControl = grid; }

        public GridColumnCollection Columns { get; }
        public GridOptionsView OptionsView { get; } = new GridOptionsView();
        public GridOptionsBehavior OptionsBehavior { get; } = new GridOptionsBehavior();
        public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
        public GridOptionsFilter OptionsFilter { get; } = new GridOptionsFilter();
        public GridOptionsNavigation OptionsNavigation { get; } = new GridOptionsNavigation();
        public GridOptionsSelection OptionsSelection { get; } = new GridOptionsSelection();
        public GridColumnSortInfoCollection SortInfo { get; } = new GridColumnSortInfoCollection();
        public GridViewAppearances Appearance { get; } = new GridViewAppearances();
        public DrawFocusRectStyle FocusRectStyle { get; set; }
        public ShowButtonModeEnum ShowButtonMode { get; set; }
        public string ViewCaption { get; set; }
        public int RowHeight { get; set; } = -1;

        public event FocusedRowChangedEventHandler FocusedRowChanged;
        public event FocusedColumnChangedEventHandler FocusedColumnChanged;
        public event RowStyleEventHandler RowStyle;
        public event RowCellStyleEventHandler RowCellStyle;
        public event RowCellCustomDrawEventHandler CustomDrawCell;
        public event ColumnHeaderCustomDrawEventHandler CustomDrawColumnHeader;
        public event CustomRowCellEditEventHandler CustomRowCellEdit;
        public event CancelEventHandler ShowingEditor;
        public event EventHandler ShownEditor;
        public event EventHandler HiddenEditor;
        public event ValidateRowEventHandler ValidateRow;
        public event InitNewRowEventHandler InitNewRow;
        public event RowObjectEventHandler RowUpdated;
        public event CustomColumnDisplayTextEventHandler CustomColumnDisplayText;
        public event CustomColumnDataEventHandler CustomUnboundColumnData;
        public event CellValueChangedEventHandler CellValueChanged;
        public event CellValueChangedEventHandler CellValueChanging;
        public event EventHandler SelectionChanged;
        public event MouseEventHandler MouseUp;
        public event MouseEventHandler MouseDown;
        public event EventHandler DoubleClick;
        public event EventHandler Click;
        public event KeyEventHandler KeyDown;

        private DataGridView Grid => GridControl;

        protected override void Attach(GridControl grid)
        {
            grid.CurrentCellChanged += OnCurrentCellChanged;
            grid.CellFormatting += OnCellFormatting;
            grid.CellPainting += OnCellPainting;
            grid.CellBeginEdit += OnCellBeginEdit;
            grid.EditingControlShowing += OnEditingControlShowing;
            grid.CellEndEdit += OnCellEndEdit;
            grid.RowValidating += OnRowValidating;
            grid.RowValidated += OnRowValidated;
            grid.DefaultValuesNeeded += OnDefaultValuesNeeded;
            grid.CellValueChanged += OnCellValueChanged;
            grid.CurrentCellDirtyStateChanged += OnCurrentCellDirtyStateChanged;
            grid.CellContentClick += OnCellContentClick;
            grid.DataBindingComplete += OnDataBindingComplete;
            grid.CellValueNeeded += OnCellValueNeeded;
            grid.CellValuePushed += OnCellValuePushed;
            grid.DataError += OnDataError;
            grid.SelectionChanged += OnSelectionChanged;
            grid.MouseUp += OnMouseUp;
            grid.MouseDown += OnMouseDown;
            grid.DoubleClick += OnDoubleClick;
            grid.Click += OnClick;
            grid.KeyDown += OnKeyDown;
            SyncColumns();
        }

        protected override void Detach(GridControl grid)
        {
            grid.CurrentCellChanged -= OnCurrentCellChanged;
            grid.CellFormatting -= OnCellFormatting;
            grid.CellPainting -= OnCellPainting;
            grid.CellBeginEdit -= OnCellBeginEdit;
            grid.EditingControlShowing -= OnEditingControlShowing;
            grid.CellEndEdit -= OnCellEndEdit;
            grid.RowValidating -= OnRowValidating;
            grid.RowValidated -= OnRowValidated;
            grid.DefaultValuesNeeded -= OnDefaultValuesNeeded;
            grid.CellValueChanged -= OnCellValueChanged;
            grid.CurrentCellDirtyStateChanged -= OnCurrentCellDirtyStateChanged;
            grid.CellContentClick -= OnCellContentClick;
            grid.DataBindingComplete -= OnDataBindingComplete;
            grid.CellValueNeeded -= OnCellValueNeeded;
            grid.CellValuePushed -= OnCellValuePushed;
            grid.DataError -= OnDataError;
            grid.SelectionChanged -= OnSelectionChanged;
            grid.MouseUp -= OnMouseUp;
            grid.MouseDown -= OnMouseDown;
            grid.DoubleClick -= OnDoubleClick;
            grid.Click -= OnClick;
            grid.KeyDown -= OnKeyDown;
        }

        public override void BeginInit() => _updating++;
        public override void EndInit() { if (_updating > 0) _updating--; SyncColumns(); }
        public override void BeginUpdate() { _updating++; base.BeginUpdate(); }
        public override void EndUpdate() { if (_updating > 0) _updating--; SyncColumns(); base.EndUpdate(); }

        internal void OnColumnChanged(object sender, EventArgs e) => SyncColumns();

        /// <summary>Builds one DataGridView column per GridColumn, in VisibleIndex order.</summary>
        internal void SyncColumns()
        {
            var grid = Grid;
            if (grid == null || _updating > 0) return;
            grid.SuspendLayout();
            try
            {
                grid.Columns.Clear();
                var ordered = Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex).Concat(Columns.Where(c => !c.Visible)).ToList();
                foreach (var column in ordered) grid.Columns.Add(CreateGridColumn(column));
                ApplyOptions();
            }
            finally { grid.ResumeLayout(); }
        }

        private DataGridViewColumn CreateGridColumn(GridColumn column)
        {
            DataGridViewColumn dc;
            var edit = column.ColumnEdit;
            if (edit is RepositoryItemCheckEdit)
                dc = new DataGridViewCheckBoxColumn { ThreeState = ((RepositoryItemCheckEdit)edit).AllowGrayed };
            else if (edit is RepositoryItemLookUpEditBase lookup)
            {
                var combo = new DataGridViewComboBoxColumn { DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox, FlatStyle = FlatStyle.Flat };
                var rows = lookup.GetRows();
                if (rows.Count > 0 || lookup.DataSource != null)
                {
                    combo.DataSource = lookup.DataSource is IListSource || lookup.DataSource is IList ? lookup.DataSource : rows;
                    var display = edit is RepositoryItemLookUpEdit le && string.IsNullOrEmpty(le.DisplayMember) ? le.Columns.FirstOrDefault()?.FieldName ?? string.Empty : lookup.DisplayMember;
                    combo.DisplayMember = display;
                    combo.ValueMember = string.IsNullOrEmpty(lookup.ValueMember) ? display : lookup.ValueMember;
                }
                dc = combo;
            }
            else if (edit is RepositoryItemComboBox cb)
            {
                var combo = new DataGridViewComboBoxColumn { DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox, FlatStyle = FlatStyle.Flat };
                foreach (var item in cb.Items) if (item != null) combo.Items.Add(item is ImageComboBoxItem ic ? ic.Value ?? ic.Description : item);
                dc = combo;
            }
            else if (edit is RepositoryItemButtonEdit be && !(edit is RepositoryItemPopupBase) && be.TextEditStyle == TextEditStyles.HideTextEditor && be.Buttons.Count > 0)
                dc = new DataGridViewButtonColumn { Text = be.Buttons[0].Caption is string c && c.Length > 0 ? c : ButtonText(be.Buttons[0]), UseColumnTextForButtonValue = true };
            else
                dc = new DataGridViewTextBoxColumn();

            dc.Name = string.IsNullOrEmpty(column.Name) ? column.FieldName : column.Name;
            if (column.UnboundType == UnboundColumnType.Bound) dc.DataPropertyName = column.FieldName;
            dc.HeaderText = column.OptionsColumn.ShowCaption ? column.ToString() : string.Empty;
            dc.Visible = column.Visible;
            dc.Width = Math.Max(column.MinWidth > 0 ? column.MinWidth : 5, column.Width);
            if (column.OptionsColumn.FixedWidth || !column.OptionsColumn.AllowSize) { dc.AutoSizeMode = DataGridViewAutoSizeColumnMode.None; dc.Resizable = DataGridViewTriState.False; }
            dc.ReadOnly = column.OptionsColumn.ReadOnly || !column.OptionsColumn.AllowEdit || (edit != null && edit.ReadOnly && !(dc is DataGridViewButtonColumn));
            dc.SortMode = column.OptionsColumn.AllowSort == DefaultBoolean.False || !OptionsCustomization.AllowSort ? DataGridViewColumnSortMode.NotSortable : DataGridViewColumnSortMode.Automatic;
            if (column.DisplayFormat.FormatType != FormatType.None && !string.IsNullOrEmpty(column.DisplayFormat.FormatString))
                dc.DefaultCellStyle.Format = column.DisplayFormat.FormatString;
            column.AppearanceCell.ApplyTo(dc.DefaultCellStyle);
            dc.Tag = column;
            return dc;
        }

        private static string ButtonText(EditorButton b)
        {
            switch (b.Kind)
            {
                case ButtonPredefines.Delete: case ButtonPredefines.Close: return "×";
                case ButtonPredefines.Plus: return "+";
                case ButtonPredefines.Ellipsis: return "...";
                default: return string.Empty;
            }
        }

        private void ApplyOptions()
        {
            var grid = Grid;
            if (grid == null) return;
            bool editable = OptionsBehavior.Editable && !OptionsBehavior.ReadOnly;
            grid.ReadOnly = !editable;
            grid.AllowUserToAddRows = editable && OptionsView.NewItemRowPosition != NewItemRowPosition.None && OptionsBehavior.AllowAddRows != DefaultBoolean.False;
            grid.AllowUserToDeleteRows = editable && OptionsBehavior.AllowDeleteRows == DefaultBoolean.True;
            grid.RowHeadersVisible = OptionsView.ShowIndicator;
            grid.ColumnHeadersVisible = OptionsView.ShowColumnHeaders;
            grid.AllowUserToOrderColumns = OptionsCustomization.AllowColumnMoving;
            grid.AllowUserToResizeRows = OptionsCustomization.AllowRowSizing;
            grid.AllowUserToResizeColumns = OptionsCustomization.AllowColumnResizing;
            grid.MultiSelect = OptionsSelection.MultiSelect;
            grid.AutoSizeColumnsMode = OptionsView.ColumnAutoWidth ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None;
        }

        internal void ApplySort()
        {
            var grid = Grid;
            var first = SortInfo.FirstOrDefault();
            if (grid == null || first == null || grid.DataSource == null) return;
            var dc = grid.Columns.Cast<DataGridViewColumn>().FirstOrDefault(c => c.Tag == first.Column);
            if (dc == null || dc.SortMode == DataGridViewColumnSortMode.NotSortable || string.IsNullOrEmpty(dc.DataPropertyName)) return;
            try { grid.Sort(dc, first.SortOrder == ColumnSortOrder.Descending ? ListSortDirection.Descending : ListSortDirection.Ascending); }
            catch (InvalidOperationException) { }
        }

        public void PopulateColumns()
        {
            var grid = Grid;
            if (grid == null) return;
            object source = grid.DataSource;
            if (source is IListSource ls) source = ls.GetList();
            PropertyDescriptorCollection props = null;
            if (source is ITypedList tl) props = tl.GetItemProperties(null);
            else if (source is IList list && list.Count > 0) props = TypeDescriptor.GetProperties(list[0]);
            else if (source != null)
            {
                var itemType = source.GetType().GetInterfaces().FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IList<>))?.GetGenericArguments()[0];
                if (itemType != null) props = TypeDescriptor.GetProperties(itemType);
            }
            if (props == null) return;
            BeginInit();
            Columns.Clear();
            int index = 0;
            foreach (PropertyDescriptor p in props) Columns.Add(new GridColumn { FieldName = p.Name, Caption = p.DisplayName, Name = "col" + p.Name, VisibleIndex = index++ });
            EndInit();
        }

        public void BestFitColumns() => Grid?.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
        internal void BestFitColumn(GridColumn column) { var dc = ColumnOf(column); if (dc != null) Grid.AutoResizeColumn(dc.Index); }

        // ---- row handles (row indexes of the DataGridView) ----

        private bool IsValidIndex(int rowHandle) => Grid != null && rowHandle >= 0 && rowHandle < Grid.Rows.Count;
        private int NewRowIndex => Grid != null && Grid.AllowUserToAddRows ? Grid.NewRowIndex : -1;
        private int ToIndex(int rowHandle) => rowHandle == GridControl.NewItemRowHandle ? NewRowIndex : rowHandle;
        private int ToHandle(int index) => index >= 0 && index == NewRowIndex ? GridControl.NewItemRowHandle : index;
        private DataGridViewColumn ColumnOf(GridColumn column) => Grid?.Columns.Cast<DataGridViewColumn>().FirstOrDefault(c => c.Tag == column);
        private GridColumn ColumnAt(int columnIndex) => Grid != null && columnIndex >= 0 && columnIndex < Grid.Columns.Count ? Grid.Columns[columnIndex].Tag as GridColumn : null;

        public int RowCount => Grid == null ? 0 : Grid.Rows.Count;
        public int DataRowCount => Grid == null ? 0 : Grid.Rows.Count - (Grid.AllowUserToAddRows ? 1 : 0);
        public int SelectedRowsCount => GetSelectedRows().Length;
        public bool IsNewItemRow(int rowHandle) => rowHandle == GridControl.NewItemRowHandle || (rowHandle >= 0 && rowHandle == NewRowIndex);
        public bool IsValidRowHandle(int rowHandle) => IsValidIndex(ToIndex(rowHandle));
        public bool IsDataRow(int rowHandle) => rowHandle >= 0 && !IsNewItemRow(rowHandle) && IsValidIndex(rowHandle);
        public bool IsEditing => Grid != null && Grid.IsCurrentCellInEditMode;
        public bool IsLastRow => Grid != null && FocusedRowHandle == DataRowCount - 1;
        public bool IsFirstRow => FocusedRowHandle == 0;

        public override int FocusedRowHandle
        {
            get => Grid?.CurrentCell == null ? GridControl.InvalidRowHandle : ToHandle(Grid.CurrentCell.RowIndex);
            set
            {
                int index = ToIndex(value);
                if (!IsValidIndex(index)) return;
                var col = Grid.CurrentCell?.ColumnIndex ?? FirstVisibleColumnIndex();
                if (col < 0) return;
                Grid.CurrentCell = Grid.Rows[index].Cells[col];
            }
        }

        private int FirstVisibleColumnIndex() => Grid.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).Select(c => c.Index).DefaultIfEmpty(-1).First();

        public override GridColumn FocusedColumn
        {
            get => ColumnAt(Grid?.CurrentCell?.ColumnIndex ?? -1);
            set
            {
                var dc = ColumnOf(value);
                if (dc == null || !dc.Visible) return;
                int row = Grid.CurrentCell?.RowIndex ?? (Grid.Rows.Count > 0 ? 0 : -1);
                if (row >= 0) Grid.CurrentCell = Grid.Rows[row].Cells[dc.Index];
            }
        }

        public override object GetRow(int rowHandle)
        {
            int index = ToIndex(rowHandle);
            return IsValidIndex(index) && !Grid.Rows[index].IsNewRow ? Grid.Rows[index].DataBoundItem : null;
        }

        public object GetFocusedRow() => GetRow(FocusedRowHandle);
        public DataRow GetDataRow(int rowHandle) => (GetRow(rowHandle) as DataRowView)?.Row;
        public DataRow GetFocusedDataRow() => GetDataRow(FocusedRowHandle);
        public int GetDataSourceRowIndex(int rowHandle) => rowHandle;
        public int GetRowHandle(int dataSourceIndex) => dataSourceIndex;

        public override object GetRowCellValue(int rowHandle, GridColumn column)
        {
            int index = ToIndex(rowHandle);
            var dc = ColumnOf(column);
            if (IsValidIndex(index) && dc != null) return Grid.Rows[index].Cells[dc.Index].Value;
            var row = GetRow(rowHandle);
            return row == null || column == null ? null : TypeDescriptor.GetProperties(row).Find(column.FieldName, true)?.GetValue(row);
        }

        public object GetRowCellValue(int rowHandle, string fieldName) => GetRowCellValue(rowHandle, Columns.ColumnByFieldName(fieldName) ?? new GridColumn { FieldName = fieldName });
        public string GetRowCellDisplayText(int rowHandle, GridColumn column) => Convert.ToString(GetRowCellValue(rowHandle, column));
        public string GetRowCellDisplayText(int rowHandle, string fieldName) => Convert.ToString(GetRowCellValue(rowHandle, fieldName));

        public override void SetRowCellValue(int rowHandle, GridColumn column, object value)
        {
            int index = ToIndex(rowHandle);
            var dc = ColumnOf(column);
            if (IsValidIndex(index) && dc != null) { Grid.Rows[index].Cells[dc.Index].Value = value ?? DBNull.Value; return; }
            var row = GetRow(rowHandle);
            var prop = row == null || column == null ? null : TypeDescriptor.GetProperties(row).Find(column.FieldName, true);
            prop?.SetValue(row, value);
        }

        public void SetRowCellValue(int rowHandle, string fieldName, object value) => SetRowCellValue(rowHandle, Columns.ColumnByFieldName(fieldName) ?? new GridColumn { FieldName = fieldName }, value);
        public object GetFocusedRowCellValue(GridColumn column) => GetRowCellValue(FocusedRowHandle, column);
        public object GetFocusedRowCellValue(string fieldName) => GetRowCellValue(FocusedRowHandle, fieldName);
        public void SetFocusedRowCellValue(GridColumn column, object value) => SetRowCellValue(FocusedRowHandle, column, value);
        public void SetFocusedRowCellValue(string fieldName, object value) => SetRowCellValue(FocusedRowHandle, fieldName, value);
        public object GetFocusedValue() => Grid?.CurrentCell?.Value;
        public string GetFocusedDisplayText() => Convert.ToString(Grid?.CurrentCell?.FormattedValue);
        public void SetFocusedValue(object value) { if (Grid?.CurrentCell != null) Grid.CurrentCell.Value = value; }

        /// <summary>The value in the open cell editor (or the focused cell's value).</summary>
        public object EditingValue
        {
            get => Grid?.EditingControl is IDataGridViewEditingControl ec ? ec.EditingControlFormattedValue : GetFocusedValue();
            set { if (Grid?.EditingControl is IDataGridViewEditingControl ec) ec.EditingControlFormattedValue = value; else SetFocusedValue(value); }
        }

        public Control ActiveEditor => Grid?.EditingControl;

        public override int[] GetSelectedRows()
        {
            if (Grid == null) return new int[0];
            var rows = Grid.SelectedRows.Cast<DataGridViewRow>().Select(r => r.Index)
                .Concat(Grid.SelectedCells.Cast<DataGridViewCell>().Select(c => c.RowIndex)).Distinct().OrderBy(i => i).ToList();
            if (rows.Count == 0 && Grid.CurrentCell != null) rows.Add(Grid.CurrentCell.RowIndex);
            return rows.Select(ToHandle).ToArray();
        }

        public void SelectRow(int rowHandle) { int i = ToIndex(rowHandle); if (IsValidIndex(i)) Grid.Rows[i].Selected = true; }
        public void UnselectRow(int rowHandle) { int i = ToIndex(rowHandle); if (IsValidIndex(i)) Grid.Rows[i].Selected = false; }
        public void ClearSelection() => Grid?.ClearSelection();
        public void SelectAll() => Grid?.SelectAll();
        public void SelectCell(int rowHandle, GridColumn column)
        {
            int i = ToIndex(rowHandle);
            var dc = ColumnOf(column);
            if (IsValidIndex(i) && dc != null) Grid.Rows[i].Cells[dc.Index].Selected = true;
        }

        public void DeleteRow(int rowHandle)
        {
            int i = ToIndex(rowHandle);
            if (!IsValidIndex(i) || Grid.Rows[i].IsNewRow) return;
            if (Grid.DataSource != null)
            {
                var cm = (CurrencyManager)Grid.BindingContext[Grid.DataSource, Grid.DataMember];
                if (i < cm.Count) cm.RemoveAt(i);
            }
            else Grid.Rows.RemoveAt(i);
        }

        public void DeleteSelectedRows() { foreach (var h in GetSelectedRows().OrderByDescending(h => h)) DeleteRow(h); }

        /// <summary>Adds a record to the data source and focuses it.</summary>
        public void AddNewRow()
        {
            if (Grid == null) return;
            int index;
            if (Grid.DataSource != null)
            {
                var cm = (CurrencyManager)Grid.BindingContext[Grid.DataSource, Grid.DataMember];
                cm.AddNew();
                cm.EndCurrentEdit();
                index = cm.Count - 1;
            }
            else index = Grid.Rows.Add();
            InitNewRow?.Invoke(this, new InitNewRowEventArgs(index));
            FocusedRowHandle = index;
        }

        public void MoveBy(int delta) => FocusedRowHandle = Math.Max(0, Math.Min(RowCount - 1, FocusedRowHandle + delta));
        public void MoveFirst() => FocusedRowHandle = 0;
        public void MoveLast() => FocusedRowHandle = DataRowCount - 1;
        public void MoveNext() => MoveBy(1);
        public void MovePrev() => MoveBy(-1);

        public override void RefreshData()
        {
            if (Grid == null) return;
            if (Grid.DataSource != null) (Grid.BindingContext[Grid.DataSource, Grid.DataMember] as CurrencyManager)?.Refresh();
            Grid.Invalidate();
        }

        public void RefreshRow(int rowHandle) { int i = ToIndex(rowHandle); if (IsValidIndex(i)) Grid.InvalidateRow(i); }
        public void RefreshRowCell(int rowHandle, GridColumn column) => InvalidateRowCell(rowHandle, column);
        public void InvalidateRowCell(int rowHandle, GridColumn column)
        {
            int i = ToIndex(rowHandle);
            var dc = ColumnOf(column);
            if (IsValidIndex(i) && dc != null) Grid.InvalidateCell(dc.Index, i);
        }
        public void InvalidateRow(int rowHandle) => RefreshRow(rowHandle);

        public void SetColumnError(GridColumn column, string errorText)
        {
            if (Grid?.CurrentCell == null) return;
            if (column == null) Grid.Rows[Grid.CurrentCell.RowIndex].ErrorText = errorText ?? string.Empty;
            else { var dc = ColumnOf(column); if (dc != null) Grid.Rows[Grid.CurrentCell.RowIndex].Cells[dc.Index].ErrorText = errorText ?? string.Empty; }
        }
        public void SetColumnError(GridColumn column, string errorText, DevExpress.XtraEditors.DXErrorProvider.ErrorType errorType) => SetColumnError(column, errorText);
        public string GetColumnError(GridColumn column)
        {
            if (Grid?.CurrentCell == null) return string.Empty;
            var row = Grid.Rows[Grid.CurrentCell.RowIndex];
            var dc = ColumnOf(column);
            return column == null ? row.ErrorText : dc == null ? string.Empty : row.Cells[dc.Index].ErrorText;
        }
        public bool HasColumnErrors => Grid != null && Grid.Rows.Cast<DataGridViewRow>().Any(r => !string.IsNullOrEmpty(r.ErrorText) || r.Cells.Cast<DataGridViewCell>().Any(c => !string.IsNullOrEmpty(c.ErrorText)));
        public void ClearColumnErrors() { if (Grid == null) return; foreach (DataGridViewRow r in Grid.Rows) { r.ErrorText = string.Empty; foreach (DataGridViewCell c in r.Cells) c.ErrorText = string.Empty; } }

        public void ShowEditor() { if (Grid?.CurrentCell != null) Grid.BeginEdit(true); }
        public void HideEditor() => Grid?.CancelEdit();
        public void CloseEditor() { if (Grid != null && Grid.IsCurrentCellInEditMode) Grid.EndEdit(); }
        public bool PostEditor() { if (Grid == null) return true; Grid.CommitEdit(DataGridViewDataErrorContexts.Commit); return true; }
        public bool UpdateCurrentRow() { if (Grid == null) return true; bool ok = Grid.EndEdit(); if (Grid.DataSource != null) Grid.BindingContext[Grid.DataSource, Grid.DataMember].EndCurrentEdit(); return ok; }
        public void CancelUpdateCurrentRow() { Grid?.CancelEdit(); }
        public void ExpandAllGroups() { }
        public void CollapseAllGroups() { }
        public void ClearSorting() { SortInfo.ClearSorting(); }
        public GridColumn GetVisibleColumn(int visibleIndex) => Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex).ElementAtOrDefault(visibleIndex);
        public int GetVisibleIndex(int rowHandle) => rowHandle;
        public int GetVisibleRowHandle(int visibleIndex) => visibleIndex;

        /// <summary>What lies under a point of the grid.</summary>
        public GridHitInfo CalcHitInfo(Point pt)
        {
            var info = new GridHitInfo();
            if (Grid == null) return info;
            var ht = Grid.HitTest(pt.X, pt.Y);
            info.HitPoint = pt;
            info.Column = ColumnAt(ht.ColumnIndex);
            switch (ht.Type)
            {
                case DataGridViewHitTestType.Cell:
                    info.HitTest = GridHitTest.RowCell;
                    info.RowHandle = ToHandle(ht.RowIndex);
                    break;
                case DataGridViewHitTestType.RowHeader:
                    info.HitTest = GridHitTest.RowIndicator;
                    info.RowHandle = ToHandle(ht.RowIndex);
                    break;
                case DataGridViewHitTestType.ColumnHeader:
                    info.HitTest = GridHitTest.Column;
                    info.RowHandle = GridControl.InvalidRowHandle;
                    var rect = Grid.GetCellDisplayRectangle(ht.ColumnIndex, -1, false);
                    info.CaptionRect = rect;
                    break;
                case DataGridViewHitTestType.None:
                    info.HitTest = GridHitTest.EmptyRow;
                    info.RowHandle = GridControl.InvalidRowHandle;
                    break;
                default:
                    info.HitTest = GridHitTest.None;
                    info.RowHandle = GridControl.InvalidRowHandle;
                    break;
            }
            return info;
        }

        public GridHitInfo CalcHitInfo(int x, int y) => CalcHitInfo(new Point(x, y));

        /// <summary>The layout of the view: its bounds and the header rectangle of each column.</summary>
        protected override DevExpress.XtraGrid.Views.Base.ViewInfo.BaseViewInfo GetViewInfoCore() => GetViewInfo();

        public new GridViewInfo GetViewInfo()
        {
            var info = new GridViewInfo(this);
            if (Grid == null) return info;
            info.Bounds = Grid.ClientRectangle;
            foreach (DataGridViewColumn dc in Grid.Columns)
            {
                if (!(dc.Tag is GridColumn col) || !dc.Visible) continue;
                var rect = Grid.GetCellDisplayRectangle(dc.Index, -1, false);
                info.ColumnsInfo.Add(new GridColumnInfoArgs(col, rect, rect));
            }
            return info;
        }

        // ---- DataGridView events turned into view events ----

        private void OnCurrentCellChanged(object sender, EventArgs e)
        {
            int handle = FocusedRowHandle;
            if (handle != _lastRowHandle)
            {
                var prev = _lastRowHandle;
                _lastRowHandle = handle;
                FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(prev, handle));
            }
            var column = FocusedColumn;
            if (column != _lastColumn)
            {
                var prev = _lastColumn;
                _lastColumn = column;
                FocusedColumnChanged?.Invoke(this, new FocusedColumnChangedEventArgs(prev, column));
            }
        }

        private AppearanceObject CellAppearance(int rowIndex, int columnIndex, object value)
        {
            var appearance = new AppearanceObject();
            appearance.Assign(Appearance.Row);
            int handle = ToHandle(rowIndex);
            RowStyle?.Invoke(this, new RowStyleEventArgs(handle, appearance));
            var column = ColumnAt(columnIndex);
            if (column != null) RowCellStyle?.Invoke(this, new RowCellStyleEventArgs(handle, column, value, appearance));
            return appearance;
        }

        private void OnCellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.RowIndex < 0) return;
            var appearance = CellAppearance(e.RowIndex, e.ColumnIndex, e.Value);
            appearance.ApplyTo(e.CellStyle, true);
            var column = ColumnAt(e.ColumnIndex);
            if (column != null && CustomColumnDisplayText != null && !(Grid.Columns[e.ColumnIndex] is DataGridViewCheckBoxColumn))
            {
                var args = new CustomColumnDisplayTextEventArgs(column, e.Value, Convert.ToString(e.Value), e.RowIndex);
                CustomColumnDisplayText(this, args);
                e.Value = args.DisplayText;
                e.FormattingApplied = true;
            }
            else if (column?.ColumnEdit != null && !(Grid.Columns[e.ColumnIndex] is DataGridViewComboBoxColumn) && Grid.Columns[e.ColumnIndex] is DataGridViewTextBoxColumn && e.Value != null && !(e.Value is DBNull))
            {
                e.Value = column.ColumnEdit.GetDisplayText(e.Value);
                e.FormattingApplied = true;
            }
        }

        private void OnCellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            var column = ColumnAt(e.ColumnIndex);
            if (column == null) return;
            if (e.RowIndex < 0)
            {
                if (CustomDrawColumnHeader == null) return;
                var painter = new HeaderObjectPainter { Source = e };
                var args = new ColumnHeaderCustomDrawEventArgs(e.Graphics, new GridColumnInfoArgs(column, e.CellBounds, e.CellBounds) { Graphics = e.Graphics }, painter);
                CustomDrawColumnHeader(this, args);
                e.Handled = args.Handled;
                return;
            }
            if (CustomDrawCell == null) return;
            var appearance = new AppearanceObject();
            var cellArgs = new RowCellCustomDrawEventArgs(e.Graphics, e.CellBounds, appearance, ToHandle(e.RowIndex), column, e.Value, Convert.ToString(e.FormattedValue));
            var cellInfo = new GridCellInfo(column, ToHandle(e.RowIndex), e.CellBounds);
            cellArgs.Cell = cellInfo;
            CustomDrawCell(this, cellArgs);
            var cell = Grid.Rows[e.RowIndex].Cells[e.ColumnIndex];
            var errorText = cellInfo.ViewInfo.ShowErrorIcon ? cellInfo.ViewInfo.ErrorIconText ?? string.Empty : string.Empty;
            if (cell.ErrorText != errorText) cell.ErrorText = errorText;
            if (cellArgs.Handled) { e.Handled = true; return; }
            if (appearance.Options.UseBackColor || appearance.Options.UseForeColor || appearance.Options.UseFont || cellArgs.DisplayText != Convert.ToString(e.FormattedValue))
            {
                appearance.ApplyTo(e.CellStyle, false);
                e.PaintBackground(e.CellBounds, true);
                if (Grid.Columns[e.ColumnIndex] is DataGridViewTextBoxColumn)
                    TextRenderer.DrawText(e.Graphics, cellArgs.DisplayText, e.CellStyle.Font, e.CellBounds, e.CellStyle.ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis);
                else e.PaintContent(e.CellBounds);
                e.Handled = true;
            }
        }

        private void OnCellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            var args = new CancelEventArgs();
            ShowingEditor?.Invoke(this, args);
            if (args.Cancel) { e.Cancel = true; return; }
            var column = ColumnAt(e.ColumnIndex);
            if (column != null && CustomRowCellEdit != null)
            {
                var edit = new CustomRowCellEditEventArgs(ToHandle(e.RowIndex), column, column.ColumnEdit);
                CustomRowCellEdit(this, edit);
                if (edit.RepositoryItem != column.ColumnEdit) ReplaceCell(e.RowIndex, e.ColumnIndex, edit.RepositoryItem);
            }
        }

        /// <summary>Gives one cell the editor a CustomRowCellEdit handler chose.</summary>
        private void ReplaceCell(int rowIndex, int columnIndex, RepositoryItem item)
        {
            var row = Grid.Rows[rowIndex];
            var old = row.Cells[columnIndex];
            DataGridViewCell cell;
            if (item is RepositoryItemCheckEdit) cell = new DataGridViewCheckBoxCell();
            else if (item is RepositoryItemComboBox cb) { var c = new DataGridViewComboBoxCell(); foreach (var i in cb.Items) if (i != null) c.Items.Add(i); cell = c; }
            else if (item is RepositoryItemLookUpEditBase lu) { var c = new DataGridViewComboBoxCell { DataSource = lu.GetRows(), DisplayMember = lu.DisplayMember, ValueMember = lu.ValueMember }; cell = c; }
            else cell = new DataGridViewTextBoxCell();
            if (cell.GetType() == old.GetType()) return;
            object value = old.Value;
            BeginInvokeSafe(() => { row.Cells[columnIndex] = cell; try { cell.Value = value; } catch (Exception) { } });
        }

        private void BeginInvokeSafe(Action action) { if (Grid.IsHandleCreated) Grid.BeginInvoke(action); else action(); }

        private void OnEditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e) => ShownEditor?.Invoke(this, EventArgs.Empty);
        private void OnCellEndEdit(object sender, DataGridViewCellEventArgs e) => HiddenEditor?.Invoke(this, EventArgs.Empty);

        private void OnRowValidating(object sender, DataGridViewCellCancelEventArgs e)
        {
            if (ValidateRow == null || e.RowIndex < 0 || e.RowIndex >= Grid.Rows.Count || Grid.Rows[e.RowIndex].IsNewRow || !Grid.IsCurrentRowDirty) return;
            var args = new ValidateRowEventArgs(ToHandle(e.RowIndex), Grid.Rows[e.RowIndex].DataBoundItem);
            ValidateRow(this, args);
            Grid.Rows[e.RowIndex].ErrorText = args.Valid ? string.Empty : args.ErrorText;
            if (!args.Valid) e.Cancel = true;
        }

        private void OnRowValidated(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0 && e.RowIndex < Grid.Rows.Count && !Grid.Rows[e.RowIndex].IsNewRow)
                RowUpdated?.Invoke(this, new RowObjectEventArgs(ToHandle(e.RowIndex), Grid.Rows[e.RowIndex].DataBoundItem));
        }

        private void OnDefaultValuesNeeded(object sender, DataGridViewRowEventArgs e) => InitNewRow?.Invoke(this, new InitNewRowEventArgs(GridControl.NewItemRowHandle));

        private void OnCurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            var cell = Grid.CurrentCell;
            if (cell == null || !Grid.IsCurrentCellDirty) return;
            var column = ColumnAt(cell.ColumnIndex);
            if (column != null) CellValueChanging?.Invoke(this, new CellValueChangedEventArgs(ToHandle(cell.RowIndex), column, Grid.EditingControl is IDataGridViewEditingControl ec ? ec.EditingControlFormattedValue : cell.EditedFormattedValue));
            if (cell is DataGridViewCheckBoxCell || cell is DataGridViewComboBoxCell) Grid.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        private void OnCellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            var column = ColumnAt(e.ColumnIndex);
            if (column == null || e.RowIndex < 0) return;
            var value = Grid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
            CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(ToHandle(e.RowIndex), column, value));
            if (column.ColumnEdit is RepositoryItemCheckEdit check) check.RaiseCheckedChanged(this, EventArgs.Empty);
        }

        private void OnCellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            var column = ColumnAt(e.ColumnIndex);
            if (e.RowIndex < 0 || !(Grid.Columns[e.ColumnIndex] is DataGridViewButtonColumn) || !(column?.ColumnEdit is RepositoryItemButtonEdit be) || be.Buttons.Count == 0) return;
            { var args = new ButtonPressedEventArgs(be.Buttons[0]); be.RaiseButtonPressed(this, args); be.RaiseButtonClick(this, args); };
        }

        private void OnDataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e) { ApplySort(); }

        private void OnCellValueNeeded(object sender, DataGridViewCellValueEventArgs e)
        {
            var column = ColumnAt(e.ColumnIndex);
            if (column == null || CustomUnboundColumnData == null || e.RowIndex >= Grid.Rows.Count) return;
            var args = new CustomColumnDataEventArgs(column, e.RowIndex, null, true, Grid.Rows[e.RowIndex].DataBoundItem);
            CustomUnboundColumnData(this, args);
            e.Value = args.Value;
        }

        private void OnCellValuePushed(object sender, DataGridViewCellValueEventArgs e)
        {
            var column = ColumnAt(e.ColumnIndex);
            if (column == null || CustomUnboundColumnData == null) return;
            CustomUnboundColumnData(this, new CustomColumnDataEventArgs(column, e.RowIndex, e.Value, false, Grid.Rows[e.RowIndex].DataBoundItem));
        }

        private void OnDataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            if (e.RowIndex >= 0) Grid.Rows[e.RowIndex].ErrorText = e.Exception?.Message ?? string.Empty;
            e.ThrowException = false;
        }

        private void OnSelectionChanged(object sender, EventArgs e) => SelectionChanged?.Invoke(this, e);
        private void OnMouseUp(object sender, MouseEventArgs e) => MouseUp?.Invoke(this, e);
        private void OnMouseDown(object sender, MouseEventArgs e) => MouseDown?.Invoke(this, e);
        private void OnDoubleClick(object sender, EventArgs e) => DoubleClick?.Invoke(this, e);
        private void OnClick(object sender, EventArgs e) => Click?.Invoke(this, e);
        private void OnKeyDown(object sender, KeyEventArgs e) => KeyDown?.Invoke(this, e);
    }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public enum GridHitTest { None, Column, ColumnEdge, ColumnFilterButton, ColumnPanel, ColumnButton, GroupPanel, GroupPanelColumn, Row, RowCell, RowDetail, RowIndicator, RowEdge, RowPreview, EmptyRow, Footer, RowFooter, VScrollBar, HScrollBar, FixedLeftDiv, FixedRightDiv, MasterTabPageHeader, CustomizationForm, FilterPanel, ViewCaption }

    public class GridHitInfo
    {
        public GridHitTest HitTest { get; internal set; }
        public int RowHandle { get; internal set; } = DevExpress.XtraGrid.GridControl.InvalidRowHandle;
        public GridColumn Column { get; internal set; }
        public Point HitPoint { get; internal set; }
        public Rectangle CaptionRect { get; internal set; }
        public bool InRow => HitTest == GridHitTest.Row || HitTest == GridHitTest.RowCell || HitTest == GridHitTest.RowIndicator;
        public bool InRowCell => HitTest == GridHitTest.RowCell;
        public bool InColumn => HitTest == GridHitTest.Column;
        public bool InColumnPanel => HitTest == GridHitTest.Column || HitTest == GridHitTest.ColumnPanel;
        public bool IsValid => HitTest != GridHitTest.None;
    }

    public class GridColumnsInfo : System.Collections.ObjectModel.Collection<GridColumnInfoArgs>
    {
        public GridColumnInfoArgs this[GridColumn column] => this.FirstOrDefault(c => c.Column == column);
    }

    public class GridCellInfo
    {
        public GridCellInfo(GridColumn column, int rowHandle, Rectangle bounds) { Column = column; RowHandle = rowHandle; Bounds = bounds; ViewInfo = new DevExpress.XtraEditors.ViewInfo.BaseEditViewInfo(column?.ColumnEdit) { Bounds = bounds }; }
        public DevExpress.XtraEditors.ViewInfo.BaseEditViewInfo ViewInfo { get; }
        public GridColumn Column { get; }
        public int RowHandle { get; }
        public Rectangle Bounds { get; }
    }

    public class GridViewInfo : DevExpress.XtraGrid.Views.Base.ViewInfo.BaseViewInfo
    {
        public GridViewInfo(GridView view) { View = view; }
        public GridView View { get; }
        public GridColumnsInfo ColumnsInfo { get; } = new GridColumnsInfo();
        public GridCellInfo GetGridCellInfo(int rowHandle, GridColumn column) => new GridCellInfo(column, rowHandle, Rectangle.Empty);
    }
}

namespace DevExpress.XtraEditors.Repository
{
    /// <summary>A lookup whose drop-down is a grid view (View).</summary>
    public class RepositoryItemGridLookUpEdit : RepositoryItemLookUpEditBase
    {
        public override string EditorTypeName => "LookUpEdit";
        public GridView View { get; set; } = new GridView();
        public int PopupFilterMode { get; set; }
    }
}
