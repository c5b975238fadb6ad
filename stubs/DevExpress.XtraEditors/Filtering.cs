// Stand-in for DevExpress.XtraEditors.Filtering and FilterControl (DevExpress.XtraEditors assembly). The
// filter builder is a text box holding the criteria in the DevExpress.Data.Filtering text form; the columns
// it offers are listed beside it and a double click puts the column into the text.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data.Filtering;
using DevExpress.Data.Filtering.Helpers;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors.Filtering
{
    public enum FilterControlMenuType { Group, Clause, Column, NodeAction, ClauseType, AdditionalOperandParameter }

    /// <summary>A node of the filter tree: a group of conditions or one condition (clause).</summary>
    public abstract class Node
    {
        public GroupNode ParentNode { get; internal set; }
    }

    public class GroupNode : Node
    {
        public GroupOperatorType NodeType { get; set; }
        public List<Node> SubNodes { get; } = new List<Node>();
    }

    public class ClauseNode : Node
    {
        public ClauseType Operation { get; set; }
        public OperandProperty FirstOperand { get; set; }
        public List<CriteriaOperator> AdditionalOperands { get; } = new List<CriteriaOperator>();
    }

    public class ShowValueEditorEventArgs : EventArgs
    {
        public ShowValueEditorEventArgs(RepositoryItem customRepositoryItem, ClauseNode currentNode) { CustomRepositoryItem = customRepositoryItem; CurrentNode = currentNode; }
        public RepositoryItem CustomRepositoryItem { get; set; }
        public ClauseNode CurrentNode { get; }
        public int OperandIndex { get; set; }
    }
    public delegate void ShowValueEditorEventHandler(object sender, ShowValueEditorEventArgs e);

    public abstract class FilterColumn
    {
        public abstract string ColumnCaption { get; }
        public abstract string FieldName { get; }
        public abstract Type ColumnType { get; }
        public abstract RepositoryItem ColumnEditor { get; }
        public virtual FilterColumnClauseClass ClauseClass => FilterColumnClauseClass.Generic;
        public virtual Image Image => null;
        public override string ToString() => ColumnCaption;
    }

    public class UnboundFilterColumn : FilterColumn
    {
        private readonly string _caption, _fieldName;
        private readonly Type _type;
        private readonly RepositoryItem _editor;
        private readonly FilterColumnClauseClass _clauseClass;

        public UnboundFilterColumn(string columnCaption, string fieldName, Type columnType, RepositoryItem columnEditor, FilterColumnClauseClass clauseClass)
        { _caption = columnCaption; _fieldName = fieldName; _type = columnType; _editor = columnEditor; _clauseClass = clauseClass; }

        public override string ColumnCaption => _caption;
        public override string FieldName => _fieldName;
        public override Type ColumnType => _type;
        public override RepositoryItem ColumnEditor => _editor;
        public override FilterColumnClauseClass ClauseClass => _clauseClass;
    }

    public class FilterColumnCollection : DevExpress.XtraEditors.Controls.NotifyingList<FilterColumn>
    {
        public FilterColumn this[string fieldName] => ((IEnumerable<FilterColumn>)this).FirstOrDefault(c => c.FieldName == fieldName);
        public void Sort() { var sorted = ((IEnumerable<FilterColumn>)this).OrderBy(c => c.ColumnCaption, StringComparer.CurrentCultureIgnoreCase).ToList(); Clear(); foreach (var c in sorted) Add(c); }
    }

    public class ShowFilterControlMenuEventArgs : EventArgs
    {
        public ShowFilterControlMenuEventArgs(FilterControlMenuType menuType, DXPopupMenu menu, Point point) { MenuType = menuType; Menu = menu; Point = point; }
        public FilterControlMenuType MenuType { get; }
        public DXPopupMenu Menu { get; }
        public Point Point { get; }
        public bool ShowMenu { get; set; } = true;
    }
    public delegate void ShowFilterControlMenuEventHandler(object sender, ShowFilterControlMenuEventArgs e);
}

namespace DevExpress.XtraEditors
{
    using DevExpress.XtraEditors.Filtering;

    public class FilterControl : Control
    {
        private readonly TextBox _text = new TextBox { Multiline = true, ScrollBars = ScrollBars.Vertical, Dock = DockStyle.Fill };
        private readonly ListBox _columns = new ListBox { Dock = DockStyle.Left, Width = 150, IntegralHeight = false };
        private CriteriaOperator _criteria;
        private bool _syncing;

        public FilterControl()
        {
            Controls.Add(_text);
            Controls.Add(_columns);
            _columns.DoubleClick += (s, e) =>
            {
                if (_columns.SelectedItem is FilterColumn c) _text.SelectedText = new OperandProperty(c.FieldName).ToString() + " = ";
            };
            _text.TextChanged += (s, e) => { if (!_syncing) FilterString = _text.Text; };
            _text.MouseUp += (s, e) => { if (e.Button == MouseButtons.Right) ShowClauseMenu(e.Location); };
            _columns.MouseUp += (s, e) => { if (e.Button == MouseButtons.Right) ShowColumnMenu(e.Location); };
            Size = new Size(300, 150);
        }

        public FilterColumnCollection FilterColumns { get; } = new FilterColumnCollection();
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        public bool ShowOperandTypeIcon { get; set; }
        public bool ShowGroupCommandsIcon { get; set; }
        public bool AllowAggregateEditing { get; set; }
        public object SourceControl { get; set; }

        public event FilterChangedEventHandler FilterChanged;
        public event ShowFilterControlMenuEventHandler ShowFilterControlMenu;
        public event ShowValueEditorEventHandler BeforeShowValueEditor;

        public void SetFilterColumnsCollection(FilterColumnCollection columns)
        {
            FilterColumns.Clear();
            if (columns != null) foreach (FilterColumn c in columns) FilterColumns.Add(c);
            RefreshColumns();
        }

        private void RefreshColumns()
        {
            _columns.Items.Clear();
            _columns.Items.AddRange(FilterColumns.Cast<object>().ToArray());
        }

        /// <summary>The criteria tree; set from the text when that parses, else left as it was.</summary>
        public CriteriaOperator FilterCriteria
        {
            get => _criteria;
            set
            {
                _criteria = value;
                _syncing = true;
                try { _text.Text = CriteriaOperator.ToString(value); } finally { _syncing = false; }
                FilterChanged?.Invoke(this, new FilterChangedEventArgs(FilterChangedAction.RebuildWholeTree));
            }
        }

        public string FilterString
        {
            get => CriteriaOperator.ToString(_criteria);
            set
            {
                CriteriaOperator parsed;
                try { parsed = CriteriaOperator.Parse(value); }
                catch (CriteriaParserException) { _text.BackColor = Color.MistyRose; return; }
                _text.BackColor = SystemColors.Window;
                _criteria = parsed;
                if (_text.Text != value) { _syncing = true; try { _text.Text = value; } finally { _syncing = false; } }
                FilterChanged?.Invoke(this, new FilterChangedEventArgs(FilterChangedAction.ValueChanged));
            }
        }

        public void RefreshNodes() { RefreshColumns(); _syncing = true; try { _text.Text = FilterString; } finally { _syncing = false; } }
        public void ApplyFilter() { }

        private static readonly KeyValuePair<ClauseType, string>[] ClauseTexts =
        {
            new KeyValuePair<ClauseType, string>(ClauseType.Equals, " = "), new KeyValuePair<ClauseType, string>(ClauseType.DoesNotEqual, " <> "),
            new KeyValuePair<ClauseType, string>(ClauseType.Greater, " > "), new KeyValuePair<ClauseType, string>(ClauseType.GreaterOrEqual, " >= "),
            new KeyValuePair<ClauseType, string>(ClauseType.Less, " < "), new KeyValuePair<ClauseType, string>(ClauseType.LessOrEqual, " <= "),
            new KeyValuePair<ClauseType, string>(ClauseType.Between, " Between(, )"), new KeyValuePair<ClauseType, string>(ClauseType.NotBetween, " Not Between(, )"),
            new KeyValuePair<ClauseType, string>(ClauseType.Like, " Like "), new KeyValuePair<ClauseType, string>(ClauseType.NotLike, " Not Like "),
            new KeyValuePair<ClauseType, string>(ClauseType.IsNull, " Is Null"), new KeyValuePair<ClauseType, string>(ClauseType.IsNotNull, " Is Not Null"),
            new KeyValuePair<ClauseType, string>(ClauseType.AnyOf, " In ()"), new KeyValuePair<ClauseType, string>(ClauseType.NoneOf, " Not In ()"),
        };

        private static string Caption(ClauseType type)
        {
            switch (type)
            {
                case ClauseType.Equals: return "Equals";
                case ClauseType.DoesNotEqual: return "Does not equal";
                case ClauseType.Greater: return "Is greater than";
                case ClauseType.GreaterOrEqual: return "Is greater than or equal to";
                case ClauseType.Less: return "Is less than";
                case ClauseType.LessOrEqual: return "Is less than or equal to";
                case ClauseType.Between: return "Is between";
                case ClauseType.NotBetween: return "Is not between";
                case ClauseType.Like: return "Is like";
                case ClauseType.NotLike: return "Is not like";
                case ClauseType.IsNull: return "Is blank";
                case ClauseType.IsNotNull: return "Is not blank";
                case ClauseType.AnyOf: return "Is any of";
                default: return "Is none of";
            }
        }

        /// <summary>The operator menu (Tag: the ClauseType); a click puts the operator into the text. Handlers may change it first.</summary>
        private void ShowClauseMenu(Point location)
        {
            var menu = new DXPopupMenu();
            foreach (var pair in ClauseTexts)
            {
                var text = pair.Value;
                var item = new DXMenuItem(Caption(pair.Key)) { Tag = pair.Key };
                item.Click += (s, e) =>
                {
                    var chosen = (DXMenuItem)s;
                    var type = chosen.Tag is ClauseType t ? t : pair.Key;
                    _text.SelectedText = ClauseTexts.First(p => p.Key == type).Value;
                };
                menu.Items.Add(item);
            }
            var args = new ShowFilterControlMenuEventArgs(FilterControlMenuType.Clause, menu, location);
            ShowFilterControlMenu?.Invoke(this, args);
            if (args.ShowMenu && menu.Items.Count > 0) menu.ShowPopup(_text, location);
        }

        /// <summary>The column menu: one item per column, putting the column into the text.</summary>
        private void ShowColumnMenu(Point location)
        {
            var menu = new DXPopupMenu();
            foreach (FilterColumn c in FilterColumns)
            {
                var column = c;
                menu.Items.Add(new DXMenuItem(c.ColumnCaption, (s, e) => _text.SelectedText = new OperandProperty(column.FieldName).ToString()));
            }
            var args = new ShowFilterControlMenuEventArgs(FilterControlMenuType.Column, menu, location);
            ShowFilterControlMenu?.Invoke(this, args);
            if (args.ShowMenu && menu.Items.Count > 0) menu.ShowPopup(_columns, location);
        }

        public override string Text { get => FilterString; set => FilterString = value; }
    }
}
