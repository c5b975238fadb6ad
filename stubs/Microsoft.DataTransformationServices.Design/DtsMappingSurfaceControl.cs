// Stand-in for Microsoft.DataTransformationServices.Design (SSIS designer): the mapping surface with one or two
// movable column grids, whose connections join column names of the first grid to those of the second.
using System;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.DataWarehouse.Controls;
using Microsoft.SqlServer.Management.UI.Grid;

namespace Microsoft.DataTransformationServices.Design
{
    public class ColumnInfo
    {
        public string Name { get; set; }
    }

    public class DtsSurfaceConnection : SurfaceConnection
    {
        public DtsSurfaceConnection(Control sourceConnectorControl, object sourceConnectorObject,
            Control destinationConnectorControl, object destinationConnectorObject)
            : base(sourceConnectorControl, sourceConnectorObject, destinationConnectorControl, destinationConnectorObject)
        {
        }
    }

    /// <summary>A titled panel around a column grid.</summary>
    public class MovableSizableGrid : Panel
    {
        public enum GridLayoutCase { Standard }

        private readonly Label _title = new Label();
        private readonly GridControl _grid = new GridControl();

        public MovableSizableGrid()
        {
            BorderStyle = BorderStyle.FixedSingle;
            _grid.Dock = DockStyle.Fill;
            _title.Dock = DockStyle.Top;
            _title.Height = 18;
            Controls.Add(_grid);
            Controls.Add(_title);
        }

        public GridControl GridControl { get { return _grid; } }
        public GridLayoutCase GridLayout { get; set; }
        public int ColumnNameIndex { get { return 0; } }

        public override string Text
        {
            get { return _title.Text; }
            set { _title.Text = value; }
        }

        internal void Fill(ColumnInfo[] columns)
        {
            _grid.Items.Clear();
            foreach (ColumnInfo column in columns) _grid.Items.Add(column.Name);
        }

        internal int IndexOf(string columnName)
        {
            return _grid.Items.IndexOf(columnName);
        }
    }

    public class DtsMappingSurfaceControl : MappingSurfaceControl
    {
        private readonly MovableSizableGrid _first = new MovableSizableGrid();
        private readonly MovableSizableGrid _second = new MovableSizableGrid();
        private bool _twoTables = true;

        public DtsMappingSurfaceControl()
        {
            Controls.Add(_first);
            Controls.Add(_second);
            LayoutGrids();
        }

        public MovableSizableGrid FirstMovableGridControl { get { return _first; } }
        public MovableSizableGrid SecondMovableGridControl { get { return _second; } }

        public bool TwoTables
        {
            get { return _twoTables; }
            set { _twoTables = value; _second.Visible = value; LayoutGrids(); }
        }

        public void InitializeFirstTable(ColumnInfo[] columns) { _first.Fill(columns); }
        public void InitializeSecondTable(ColumnInfo[] columns) { _second.Fill(columns); }

        /// <summary>Connects a column of the first grid to a column of the second.</summary>
        public void AddConnector(string firstColumnName, string secondColumnName)
        {
            if (_first.IndexOf(firstColumnName) < 0)
                throw new ArgumentException("Column not found: " + firstColumnName, "firstColumnName");
            if (_second.IndexOf(secondColumnName) < 0)
                throw new ArgumentException("Column not found: " + secondColumnName, "secondColumnName");
            Connections.Add(new DtsSurfaceConnection(_first, firstColumnName, _second, secondColumnName));
        }

        /// <summary>Removes every connection that starts at the given column.</summary>
        public void DeleteConnectors(string sourceColumnName)
        {
            for (int i = Connections.Count - 1; i >= 0; i--)
            {
                if (Equals(Connections[i].SourceConnectorObject, sourceColumnName)) Connections.RemoveAt(i);
            }
        }

        protected override Point GetAnchor(Control control, object connectorObject, bool source)
        {
            MovableSizableGrid grid = control as MovableSizableGrid;
            int index = grid == null ? -1 : grid.IndexOf(connectorObject as string);
            if (index < 0) return base.GetAnchor(control, connectorObject, source);
            Rectangle item = grid.GridControl.GetItemRectangle(index);
            Rectangle r = RectangleToClient(grid.GridControl.RectangleToScreen(item));
            return new Point(source ? r.Right : r.Left, r.Top + r.Height / 2);
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            LayoutGrids();
        }

        private void LayoutGrids()
        {
            int width = Math.Max(1, ClientSize.Width / 3);
            _first.SetBounds(0, 0, width, ClientSize.Height);
            _second.SetBounds(ClientSize.Width - width, 0, width, ClientSize.Height);
            Invalidate();
        }
    }
}
