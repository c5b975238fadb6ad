// Stand-in for Microsoft.DataWarehouse.Controls (BI designer controls): a surface that keeps connections between
// objects of two controls, draws them as lines and lets the user select and delete them.
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Windows.Forms;

namespace Microsoft.DataWarehouse.Controls
{
    public class SurfaceConnection
    {
        public SurfaceConnection(Control sourceConnectorControl, object sourceConnectorObject,
            Control destinationConnectorControl, object destinationConnectorObject)
        {
            SourceConnectorControl = sourceConnectorControl;
            SourceConnectorObject = sourceConnectorObject;
            DestinationConnectorControl = destinationConnectorControl;
            DestinationConnectorObject = destinationConnectorObject;
        }
        public Control SourceConnectorControl { get; private set; }
        public object SourceConnectorObject { get; private set; }
        public Control DestinationConnectorControl { get; private set; }
        public object DestinationConnectorObject { get; private set; }
    }

    public class SurfaceConnectionEventArgs : EventArgs
    {
        public SurfaceConnectionEventArgs(SurfaceConnection connection) { Connection = connection; }
        public SurfaceConnection Connection { get; private set; }
    }

    public class DeleteConnectorsEventArgs : EventArgs
    {
        public bool CancelAction { get; set; }
    }

    public delegate void SurfaceConnectionAddedEventHandler(object sender, SurfaceConnectionEventArgs args);
    public delegate void SurfaceConnectionRemovedEventHandler(object sender, SurfaceConnectionEventArgs args);
    public delegate void SelectedSurfaceConnectionAddedEventHandler(object sender, SurfaceConnectionEventArgs args);
    public delegate void SelectedSurfaceConnectionRemovedEventHandler(object sender, SurfaceConnectionEventArgs args);
    public delegate void DeleteConnectorsEventHandler(object sender, DeleteConnectorsEventArgs args);

    /// <summary>The surface's connections; adding or removing one raises the surface's events.</summary>
    public class SurfaceConnectionCollection : Collection<SurfaceConnection>
    {
        private readonly MappingSurfaceControl _owner;
        internal SurfaceConnectionCollection(MappingSurfaceControl owner) { _owner = owner; }

        protected override void InsertItem(int index, SurfaceConnection item)
        {
            base.InsertItem(index, item);
            _owner.OnConnectionAdded(item);
        }

        protected override void RemoveItem(int index)
        {
            SurfaceConnection item = this[index];
            base.RemoveItem(index);
            _owner.OnConnectionRemoved(item);
        }

        protected override void ClearItems()
        {
            while (Count > 0) RemoveAt(Count - 1);
        }
    }

    public class MappingSurfaceControl : UserControl
    {
        public enum MappingConnectorStyle { Straight, Bezier, Line, Cascading }
        public enum EdgeDirectedness { Undirected, Directed, Right }

        private readonly SurfaceConnectionCollection _connections;
        private SurfaceConnection _selected;

        public event SurfaceConnectionAddedEventHandler SurfaceConnectionAdded;
        public event SurfaceConnectionRemovedEventHandler SurfaceConnectionRemoved;
        public event SelectedSurfaceConnectionAddedEventHandler SelectedSurfaceConnectionAdded;
        public event SelectedSurfaceConnectionRemovedEventHandler SelectedSurfaceConnectionRemoved;
        public event DeleteConnectorsEventHandler DeleteConnectorsEvent;

        public MappingSurfaceControl()
        {
            _connections = new SurfaceConnectionCollection(this);
            DoubleBuffered = true;
        }

        public MappingConnectorStyle ConnectorStyle { get; set; }
        public EdgeDirectedness EdgeDirectednessStyle { get; set; }
        public bool IsConnectionSelectable { get; set; }

        public SurfaceConnectionCollection Connections { get { return _connections; } }

        internal void OnConnectionAdded(SurfaceConnection connection)
        {
            Invalidate();
            SurfaceConnectionAdded?.Invoke(this, new SurfaceConnectionEventArgs(connection));
        }

        internal void OnConnectionRemoved(SurfaceConnection connection)
        {
            if (connection == _selected) Select(null);
            Invalidate();
            SurfaceConnectionRemoved?.Invoke(this, new SurfaceConnectionEventArgs(connection));
        }

        /// <summary>Where a connection ends on one of its controls, in surface coordinates.</summary>
        protected virtual Point GetAnchor(Control control, object connectorObject, bool source)
        {
            Rectangle r = RectangleToClient(control.RectangleToScreen(control.ClientRectangle));
            return new Point(source ? r.Right : r.Left, r.Top + r.Height / 2);
        }

        private void Select(SurfaceConnection connection)
        {
            if (_selected == connection) return;
            if (_selected != null)
                SelectedSurfaceConnectionRemoved?.Invoke(this, new SurfaceConnectionEventArgs(_selected));
            _selected = connection;
            if (_selected != null)
                SelectedSurfaceConnectionAdded?.Invoke(this, new SurfaceConnectionEventArgs(_selected));
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            foreach (SurfaceConnection c in _connections)
            {
                using (Pen pen = new Pen(c == _selected ? SystemColors.Highlight : ForeColor, c == _selected ? 2 : 1))
                {
                    e.Graphics.DrawLine(pen, GetAnchor(c.SourceConnectorControl, c.SourceConnectorObject, true),
                        GetAnchor(c.DestinationConnectorControl, c.DestinationConnectorObject, false));
                }
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (!IsConnectionSelectable) return;
            SurfaceConnection hit = null;
            foreach (SurfaceConnection c in _connections)
            {
                Point a = GetAnchor(c.SourceConnectorControl, c.SourceConnectorObject, true);
                Point b = GetAnchor(c.DestinationConnectorControl, c.DestinationConnectorObject, false);
                if (DistanceToSegment(e.Location, a, b) <= 4) { hit = c; break; }
            }
            Select(hit);
            Focus();
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode != Keys.Delete || _selected == null) return;
            DeleteConnectorsEventArgs args = new DeleteConnectorsEventArgs();
            DeleteConnectorsEvent?.Invoke(this, args);
            if (!args.CancelAction) _connections.Remove(_selected);
        }

        private static double DistanceToSegment(Point p, Point a, Point b)
        {
            double dx = b.X - a.X, dy = b.Y - a.Y;
            double len = dx * dx + dy * dy;
            double t = len == 0 ? 0 : Math.Max(0, Math.Min(1, ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / len));
            double x = a.X + t * dx - p.X, y = a.Y + t * dy - p.Y;
            return Math.Sqrt(x * x + y * y);
        }
    }
}
