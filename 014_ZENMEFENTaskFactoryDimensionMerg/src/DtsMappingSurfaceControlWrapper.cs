/*
 * Wraps a DtsMappingSurfaceControl so that columns of two tables can be linked by dragging a row
 * from one grid onto the other, or so that one table's rows can be checked. Every change to the
 * surface is turned into events that carry ColumnInformation: the Before events can be cancelled
 * through their args, and the After and check events report what happened. The two-table
 * constructor loads column names into the grids and hooks the surface, grid, mouse and drag
 * events, then replays an initial MappingList with events suspended; the single-table constructor
 * hooks the same surface events but only the first grid's mouse and drag handlers. Mouse handlers
 * record where a press started and which row is under the cursor, and a timer copies the cached
 * tooltip text onto the ToolTip. Every Raise method checks the shared _eventsSuspended flag, and
 * RemoveAllEvents detaches what the constructors attached.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Diagnostics;

using Microsoft.DataTransformationServices.Design;
using Microsoft.SqlServer.Management.UI.Grid;
using Microsoft.DataWarehouse.Controls;
using System.Drawing;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// Connector objects on the surface are column names, so every lookup from a connection back to
    /// a ColumnInformation goes through the lists' string indexers; the first table always supplies
    /// the source side of a connection and the second table the destination.
    /// </summary>
    public class DtsMappingSurfaceControlWrapper
    {
        /// <summary>
        /// The wrapped surface; it owns the grids and the connection list, and this class only
        /// reacts to and drives it.
        /// </summary>
        private DtsMappingSurfaceControl _controlMappingSurface;
        /// <summary>
        /// Shared ToolTip whose title and text are rewritten by the timer as the cursor moves
        /// between rows and grids.
        /// </summary>
        private ToolTip _controlToolTip;
        /// <summary>
        /// Polls at the ToolTip's ReshowDelay so that text computed in MouseMove is applied outside
        /// the mouse handlers.
        /// </summary>
        private Timer _controlTimer;

        /// <summary>
        /// Column lists are read both by position (check handler) and by name (connections and
        /// drops); the grids are filled in list order, so row N of a grid is item N of its list.
        /// </summary>
        private ColumnInformationList __firstTableColumns;
        private ColumnInformationList __secondTableColumns;
        private ColumnInformationList _firstTableColumns
        {
            get { return __firstTableColumns; }
            set { __firstTableColumns = value; }
        }
        private ColumnInformationList _secondTableColumns
        {
            get { return __secondTableColumns; }
            set { __secondTableColumns = value; }
        }

        /// <summary>
        /// Point where the left button was pressed on either grid; Point.Empty means no press is in
        /// progress, so a press at exactly 0,0 counts as none.
        /// </summary>
        private Point _dragStartedAt;
        /// <summary>
        /// Control a drag began from, compared with the DragOver sender so a grid refuses a drop of
        /// its own row.
        /// </summary>
        private Control _dragStartedFrom;
        /// <summary>
        /// Grid under the cursor for tooltip purposes; null stops the timer from touching the
        /// ToolTip.
        /// </summary>
        private Control _toolTipOverControl;
        /// <summary>
        /// Row last used to build the tooltip; with the control check it keeps the description from
        /// being rebuilt on every mouse move within one row.
        /// </summary>
        private long _toolTipRowIndex;
        /// <summary>
        /// Pending tooltip title and text, computed in MouseMove and pushed to the ToolTip on the
        /// next timer tick.
        /// </summary>
        private string _toolTipTitle;
        private string _toolTipContents;

        /// <summary>
        /// When true, no Before, After or check event reaches subscribers, and a Before event's
        /// args stay uncancelled, so callers that test Cancelled go ahead with the change.
        /// </summary>
        private bool _eventsSuspended;

        /// <summary>
        /// Before events pass their args by ref; a subscriber setting Cancelled stops the add or
        /// delete. After events only report a connection the surface already added or removed.
        /// </summary>
        public event BeforeMappingEventHandler BeforeMappingCreated;
        public event BeforeMappingEventHandler BeforeMappingDeleted;
        public event AfterMappingEventHandler AfterMappingCreated;
        public event AfterMappingEventHandler AfterMappingDeleted;
        public event AfterCheckEventHandler AfterChecked;

        /// <summary>
        /// Connections currently selected on the surface, kept in step by the selection handlers
        /// and read when the user deletes connectors.
        /// </summary>
        private List<SurfaceConnection> _selectedConnections;

        /// <summary>
        /// Two-table setup: fills both grids from column names, hooks every handler, then draws
        /// each given mapping with events suspended, so loading saved state does not ask
        /// subscribers for permission or report it as new.
        /// </summary>
        public DtsMappingSurfaceControlWrapper(DtsMappingSurfaceControl mappingSurfaceControl, ToolTip toolTipControl,
            string firstTableName, ColumnInformationList firstTableColumns,
            string secondTableName, ColumnInformationList secondTableColumns, MappingList connections)
        {
            _controlMappingSurface = mappingSurfaceControl;
            _controlToolTip = toolTipControl;
            _firstTableColumns = firstTableColumns;
            _secondTableColumns = secondTableColumns;

            // Tooltip style and timer are set up first; the timer runs for the wrapper's whole
            // life and does nothing until a row has been hovered.
            _controlToolTip.UseFading = true;
            _controlToolTip.IsBalloon = false;
            _controlToolTip.ToolTipIcon = ToolTipIcon.None;
            _controlTimer = new Timer();
            _controlTimer.Interval = _controlToolTip.ReshowDelay;
            _controlTimer.Tick += new EventHandler(_controlTimer_Tick);
            _controlTimer.Enabled = true;

            _controlMappingSurface.MouseLeave += new EventHandler(_controlMappingSurface_MouseLeave);

            // The grids only need names; full ColumnInformation stays in the lists and is looked
            // up by name later.
            ColumnInfo[] firstTableColumnInfo = new ColumnInfo[firstTableColumns.Count];
            for (int i = 0; i < firstTableColumns.Count; i++)
            {
                firstTableColumnInfo[i] = new ColumnInfo();
                firstTableColumnInfo[i].Name = _firstTableColumns[i].Name;
            }

            ColumnInfo[] secondTableColumnInfo = new ColumnInfo[secondTableColumns.Count];
            for (int i = 0; i < secondTableColumns.Count; i++)
            {
                secondTableColumnInfo[i] = new ColumnInfo();
                secondTableColumnInfo[i].Name = _secondTableColumns[i].Name;
            }

            // TwoTables must be set before the tables are initialized so the surface lays out a
            // second grid.
            _controlMappingSurface.TwoTables = true;

            _controlMappingSurface.InitializeFirstTable(firstTableColumnInfo);
            _controlMappingSurface.InitializeSecondTable(secondTableColumnInfo);

            // Checkbox changes are only watched on the first grid; the handler maps the row index
            // back to _firstTableColumns by position.
            _controlMappingSurface.FirstMovableGridControl.GridControl.CheckBoxStateChangedEvent +=
                new CheckBoxStateChangedEventHandler(_controlMappingSurface_CheckBoxStateChangedEventHandler);

            _controlMappingSurface.FirstMovableGridControl.Text = firstTableName;
            _controlMappingSurface.FirstMovableGridControl.GridLayout =
                Microsoft.DataTransformationServices.Design.MovableSizableGrid.GridLayoutCase.Standard;

            _controlMappingSurface.SecondMovableGridControl.Text = secondTableName;
            _controlMappingSurface.SecondMovableGridControl.GridLayout =
                Microsoft.DataTransformationServices.Design.MovableSizableGrid.GridLayoutCase.Standard;

            _controlMappingSurface.SurfaceConnectionRemoved +=
                new SurfaceConnectionRemovedEventHandler(_controlMappingSurface_SurfaceConnectionRemoved);

           _controlMappingSurface.SurfaceConnectionAdded +=
                new SurfaceConnectionAddedEventHandler(_controlMappingSurface_SurfaceConnectionAdded);

           _controlMappingSurface.DeleteConnectorsEvent +=
                new DeleteConnectorsEventHandler(_controlMappingSurface_DeleteConnectorsEvent);

           _controlMappingSurface.SelectedSurfaceConnectionAdded +=
               new SelectedSurfaceConnectionAddedEventHandler(_controlMappingSurface_SelectedSurfaceConnectionAdded);

           _controlMappingSurface.SelectedSurfaceConnectionRemoved +=
               new SelectedSurfaceConnectionRemovedEventHandler(_controlMappingSurface_SelectedSurfaceConnectionRemoved);

            // Drops are allowed on both grids; each DragOver handler then decides whether a given
            // drag is accepted.
            _controlMappingSurface.FirstMovableGridControl.AllowDrop = true;
            _controlMappingSurface.SecondMovableGridControl.AllowDrop = true;

            _controlMappingSurface.FirstMovableGridControl.GridControl.MouseDown += new MouseEventHandler(FirstMovableGridControl_MouseDown);
            _controlMappingSurface.FirstMovableGridControl.GridControl.MouseUp += new MouseEventHandler(FirstMovableGridControl_MouseUp);
            _controlMappingSurface.FirstMovableGridControl.GridControl.MouseMove += new MouseEventHandler(FirstMovableGridControl_MouseMove);

            _controlMappingSurface.SecondMovableGridControl.GridControl.MouseDown += new MouseEventHandler(SecondMovableGridControl_MouseDown);
            _controlMappingSurface.SecondMovableGridControl.GridControl.MouseUp += new MouseEventHandler(SecondMovableGridControl_MouseUp);
            _controlMappingSurface.SecondMovableGridControl.GridControl.MouseMove += new MouseEventHandler(SecondMovableGridControl_MouseMove);

            // The first grid's drag handlers sit on the movable grid control, while the second
            // grid's sit on its inner GridControl; each matches the control stored in
            // _dragStartedFrom by the other grid's MouseMove.
            _controlMappingSurface.FirstMovableGridControl.DragOver += new DragEventHandler(FirstMovableGridControl_DragOver);
            _controlMappingSurface.FirstMovableGridControl.DragDrop += new DragEventHandler(FirstMovableGridControl_DragDrop);

            _controlMappingSurface.SecondMovableGridControl.GridControl.DragOver += new DragEventHandler(SecondMovableGridControl_DragOver);
            _controlMappingSurface.SecondMovableGridControl.GridControl.DragDrop += new DragEventHandler(SecondMovableGridControl_DragDrop);

            // Suspended so the connectors added below raise none of this class's events.
            _eventsSuspended = true;
            foreach (Mapping mapping in connections)
            {
                try
                {
                    _controlMappingSurface.AddConnector(mapping.FirstColumnName, mapping.SecondColumnName);
                }
                catch (Exception ex)
                {
                    // A mapping the surface cannot draw, such as a name missing from a grid, is
                    // rethrown as an ArgumentException naming both columns, with the surface's
                    // exception kept as the inner one.
                    throw new ArgumentException("Unable to map " + mapping.FirstColumnName +
                        " to " + mapping.SecondColumnName + ".", ex);
                }
            }
            _eventsSuspended = false;

            // Selection tracking starts empty once the initial connectors are drawn.
            _selectedConnections = new List<SurfaceConnection>();
        }

        /// <summary>
        /// This constructor is setup for a single table whose rows can be checked
        /// </summary>
        public DtsMappingSurfaceControlWrapper(DtsMappingSurfaceControl mappingSurfaceControl, ToolTip toolTipControl,
            string firstTableName, ColumnInformationList firstTableColumns)
        {
            // Only the first table is loaded; _secondTableColumns keeps its default, so members
            // that look up second-table columns are not reached through checkboxes alone.
            _controlMappingSurface = mappingSurfaceControl;
            _controlToolTip = toolTipControl;
            _firstTableColumns = firstTableColumns;

            _controlToolTip.UseFading = true;
            _controlToolTip.IsBalloon = false;
            _controlToolTip.ToolTipIcon = ToolTipIcon.None;
            _controlTimer = new Timer();
            _controlTimer.Interval = _controlToolTip.ReshowDelay;
            _controlTimer.Tick += new EventHandler(_controlTimer_Tick);
            _controlTimer.Enabled = true;

            _controlMappingSurface.MouseLeave += new EventHandler(_controlMappingSurface_MouseLeave);

            ColumnInfo[] firstTableColumnInfo = new ColumnInfo[firstTableColumns.Count];
            for (int i = 0; i < firstTableColumns.Count; i++)
            {
                firstTableColumnInfo[i] = new ColumnInfo();
                firstTableColumnInfo[i].Name = _firstTableColumns[i].Name;
            }

            // TwoTables is false, so the surface shows one grid and the checkbox handler becomes
            // the main source of events.
            _controlMappingSurface.TwoTables = false;

            _controlMappingSurface.InitializeFirstTable(firstTableColumnInfo);

            GridCellCollection cells = new GridCellCollection();

            _controlMappingSurface.FirstMovableGridControl.GridControl.CheckBoxStateChangedEvent +=
                new CheckBoxStateChangedEventHandler(_controlMappingSurface_CheckBoxStateChangedEventHandler);

            _controlMappingSurface.FirstMovableGridControl.Text = firstTableName;
            _controlMappingSurface.FirstMovableGridControl.GridLayout =
                Microsoft.DataTransformationServices.Design.MovableSizableGrid.GridLayoutCase.Standard;

            _controlMappingSurface.SurfaceConnectionRemoved +=
                new SurfaceConnectionRemovedEventHandler(_controlMappingSurface_SurfaceConnectionRemoved);

            _controlMappingSurface.SurfaceConnectionAdded +=
                new SurfaceConnectionAddedEventHandler(_controlMappingSurface_SurfaceConnectionAdded);

            _controlMappingSurface.DeleteConnectorsEvent +=
                new DeleteConnectorsEventHandler(_controlMappingSurface_DeleteConnectorsEvent);

            _controlMappingSurface.SelectedSurfaceConnectionAdded +=
               new SelectedSurfaceConnectionAddedEventHandler(_controlMappingSurface_SelectedSurfaceConnectionAdded);

            _controlMappingSurface.SelectedSurfaceConnectionRemoved +=
                new SelectedSurfaceConnectionRemovedEventHandler(_controlMappingSurface_SelectedSurfaceConnectionRemoved);

            _controlMappingSurface.FirstMovableGridControl.AllowDrop = true;
            _controlMappingSurface.SecondMovableGridControl.AllowDrop = true;

            _controlMappingSurface.FirstMovableGridControl.GridControl.MouseDown += new MouseEventHandler(FirstMovableGridControl_MouseDown);
            _controlMappingSurface.FirstMovableGridControl.GridControl.MouseUp += new MouseEventHandler(FirstMovableGridControl_MouseUp);
            _controlMappingSurface.FirstMovableGridControl.GridControl.MouseMove += new MouseEventHandler(FirstMovableGridControl_MouseMove);

            _controlMappingSurface.FirstMovableGridControl.DragOver += new DragEventHandler(FirstMovableGridControl_DragOver);
            _controlMappingSurface.FirstMovableGridControl.DragDrop += new DragEventHandler(FirstMovableGridControl_DragDrop);

            // Events are live from the start; there is no initial mapping to replay.
            _eventsSuspended = false;

            _selectedConnections = new List<SurfaceConnection>();
        }

        /// <summary>
        /// Builds a fresh list from the surface's current connections, turning each connector name
        /// back into the full ColumnInformation of its table, so the result reflects any drags made
        /// since construction.
        /// </summary>
        public MappingList GetMappingList()
        {
            MappingList mappingList = new MappingList();
            foreach (DtsSurfaceConnection connection in _controlMappingSurface.Connections)
            {
                // Source connector objects are first-table column names and destination objects
                // second-table names, matching the order AddConnector is called with.
                ColumnInformation source = _firstTableColumns[(string)((SurfaceConnection)connection).SourceConnectorObject];
                ColumnInformation dest = _secondTableColumns[(string)((SurfaceConnection)connection).DestinationConnectorObject];

                mappingList.AddMapping(source, dest);
            }
            return mappingList;
        }

        public void RemoveAllMappings()
        {
            // Connections are removed one at a time. Each removal is first offered to
            // BeforeMappingDeleted, and a cancelled connection is kept and skipped.
            int index = 0;
            // The count is re-read each pass because a removal shrinks the list; index only moves
            // past connections whose deletion was cancelled. Example: with three connections where
            // the middle one is refused, index stays 0 for the first, goes to 1 at the refused
            // one, then the third slides to index 1 and is removed, ending with one connection
            // left.
            while (_controlMappingSurface.Connections.Count > index)
            {
                BeforeMappingEventArgs args = new BeforeMappingEventArgs(
                    _firstTableColumns[(string)((SurfaceConnection)_controlMappingSurface.Connections[index]).SourceConnectorObject],
                    _secondTableColumns[(string)((SurfaceConnection)_controlMappingSurface.Connections[index]).DestinationConnectorObject]);
                RaiseBeforeMappingDeletedEvent(ref args);
                if (!args.Cancelled)
                {
                    _controlMappingSurface.Connections.RemoveAt(index);
                }
                else
                {
                    index++;
                }
            }
        }

        /// <summary>
        /// Asks BeforeMappingCreated first and only draws the connector if no subscriber cancelled;
        /// either name missing from its list is found before the event is raised.
        /// </summary>
        public void AddMapping(string firstTableColumnName, string secondTableColumnName)
        {
            BeforeMappingEventArgs args = new BeforeMappingEventArgs(
                _firstTableColumns[firstTableColumnName],
                _secondTableColumns[secondTableColumnName]);
            RaiseBeforeMappingCreatedEvent(ref args);
            if (!args.Cancelled)
            {
                _controlMappingSurface.AddConnector(firstTableColumnName, secondTableColumnName);
            }
        }

        /// <summary>
        /// Surface callback after a connector appears; the column pair is rebuilt from the
        /// connector names and passed on as AfterMappingCreated.
        /// </summary>
        private void _controlMappingSurface_SurfaceConnectionAdded(object sender, SurfaceConnectionEventArgs args)
        {
            AfterMappingEventArgs myArgs = new AfterMappingEventArgs(
                _firstTableColumns[(string)args.Connection.SourceConnectorObject],
                _secondTableColumns[(string)args.Connection.DestinationConnectorObject]);
            RaiseAfterMappingCreatedEvent(myArgs);
        }

        /// <summary>
        /// Surface callback after a connector disappears, reported as AfterMappingDeleted with the
        /// same name-to-column lookup.
        /// </summary>
        private void _controlMappingSurface_SurfaceConnectionRemoved(object sender, SurfaceConnectionEventArgs args)
        {
            AfterMappingEventArgs myArgs = new AfterMappingEventArgs(
                _firstTableColumns[(string)args.Connection.SourceConnectorObject],
                _secondTableColumns[(string)args.Connection.DestinationConnectorObject]);
            RaiseAfterMappingDeletedEvent(myArgs);
        }

        /// <summary>
        /// Keeps _selectedConnections equal to the surface's selection so DeleteConnectorsEvent
        /// knows which mappings a delete key press targets.
        /// </summary>
        private void _controlMappingSurface_SelectedSurfaceConnectionRemoved(object sender, SurfaceConnectionEventArgs args)
        {
            _selectedConnections.Remove(args.Connection);
        }

        private void _controlMappingSurface_SelectedSurfaceConnectionAdded(object sender, SurfaceConnectionEventArgs args)
        {
            _selectedConnections.Add(args.Connection);
        }

        /// <summary>
        /// Reads the checkbox state back from the grid rather than from the args, and uses the row
        /// index as a position in _firstTableColumns, which holds because the grid was filled in
        /// list order.
        /// </summary>
        private void _controlMappingSurface_CheckBoxStateChangedEventHandler(object sender, CheckBoxStateChangedEventArgs args)
        {
            bool state = _controlMappingSurface.FirstMovableGridControl.GridControl.GetCheckBoxState(args.ColumnIndex, args.RowIndex);
            AfterCheckEventArgs checkArgs = new AfterCheckEventArgs(_firstTableColumns[args.RowIndex], state);
            RaiseAfterCheckEvent(checkArgs);
        }

        /// <summary>
        /// Offers each selected connection to BeforeMappingDeleted in selection order; the first
        /// refusal sets CancelAction so the surface removes none of them, while connections earlier
        /// in the list have already received the event.
        /// </summary>
        private void _controlMappingSurface_DeleteConnectorsEvent(object sender, DeleteConnectorsEventArgs args)
        {
            foreach (SurfaceConnection sc in _selectedConnections)
            {
                BeforeMappingEventArgs sArgs = new BeforeMappingEventArgs(
                    _firstTableColumns[(string)sc.SourceConnectorObject],
                    _secondTableColumns[(string)sc.DestinationConnectorObject]);
                RaiseBeforeMappingDeletedEvent(ref sArgs);
                if (sArgs.Cancelled)
                {
                    args.CancelAction = true;
                    return;
                }
            }
        }

        /// <summary>
        /// Leaving the surface clears the hovered control, so the next timer tick leaves the
        /// ToolTip as it is until a row is hovered again.
        /// </summary>
        private void _controlMappingSurface_MouseLeave(object sender, EventArgs e)
        {
            _toolTipOverControl = null;
        }

        /// <summary>
        /// Only writes to the ToolTip when the cached title or text differ from what it shows, so
        /// an unchanged hover does not reset it on every tick.
        /// </summary>
        private void _controlTimer_Tick(object sender, EventArgs e)
        {
            if (_toolTipOverControl != null && _controlToolTip.Active)
            {
                if (_toolTipTitle != _controlToolTip.ToolTipTitle ||
                    _toolTipContents != _controlToolTip.GetToolTip(_toolTipOverControl))
                {
                    _controlToolTip.ToolTipTitle = _toolTipTitle;
                    _controlToolTip.SetToolTip(_toolTipOverControl, _toolTipContents);
                }
            }
        }

        /// <summary>
        /// Records the press point in grid coordinates; MouseMove measures drag distance from here.
        /// </summary>
        private void FirstMovableGridControl_MouseDown(object sender, MouseEventArgs e)
        {
            _dragStartedAt = e.Location;
        }

        /// <summary>
        /// Releasing the button clears the press so a later move with no press cannot start a drag.
        /// </summary>
        private void FirstMovableGridControl_MouseUp(object sender, MouseEventArgs e)
        {
            _dragStartedAt = Point.Empty;
        }

        /// <summary>
        /// Does two things per move: refreshes the cached tooltip when the cursor reaches a new row
        /// or grid, and starts a drag of the pressed row's column name once the mouse has moved far
        /// enough with the left button down.
        /// </summary>
        private void FirstMovableGridControl_MouseMove(object sender, MouseEventArgs e)
        {
            HitTestInfo hitTest = _controlMappingSurface.FirstMovableGridControl.GridControl.HitTest(e.X, e.Y);
            // Negative row indexes mean the cursor is not over a data row, such as over a header
            // or empty space, and leave the tooltip cache alone.
            if (hitTest.RowIndex >= 0)
            {
                // Rebuilds only on a change of row or grid; the control check makes the first
                // hover over row 0 count as new even though _toolTipRowIndex starts at 0.
                if (hitTest.RowIndex != _toolTipRowIndex || _toolTipOverControl != (Control)sender)
                {
                    _toolTipOverControl = (Control)sender;
                    _toolTipRowIndex = hitTest.RowIndex;

                    string columnName = _controlMappingSurface.FirstMovableGridControl.GridControl.
                        GetCellString((int)hitTest.RowIndex, _controlMappingSurface.FirstMovableGridControl.ColumnNameIndex);
                    // The row's displayed name is used to find the full column, whose type,
                    // length, scale, precision and code page make up the tooltip text.
                    ColumnInformation column = _firstTableColumns[columnName];

                    _toolTipTitle = column.Name;
                    _toolTipContents = SSISUtility.DataTypeInformation.BuildDescription(
                        column.DataType, column.Length, column.Scale, column.Precision, column.CodePage);
                }
            }

            // create a drag object when left mouse is down and mouse has moved dragging distance
            if ((e.Button & MouseButtons.Left) == MouseButtons.Left)
            {
                // The threshold is half the system drag size in either direction; with a 4 by 4
                // drag size, moving 3 pixels horizontally from the press starts a drag while 2
                // pixels does not.
                Size dragDifference = new Size(Math.Abs(_dragStartedAt.X - e.X), Math.Abs(_dragStartedAt.Y - e.Y));
                if (_dragStartedAt != Point.Empty)
                {
                    if (dragDifference.Width > SystemInformation.DragSize.Width / 2 ||
                        dragDifference.Height > SystemInformation.DragSize.Height / 2)
                    {
                        // The row is taken from where the press started, not where the cursor is
                        // now, so the dragged column is the one the user clicked.
                        hitTest = _controlMappingSurface.FirstMovableGridControl.GridControl.HitTest(_dragStartedAt.X, _dragStartedAt.Y);
                        if (hitTest.RowIndex >= 0)
                        {
                            // Stored before DoDragDrop, which blocks until the drop ends, so the
                            // first grid's DragOver can reject drops back onto itself.
                            _dragStartedFrom = _controlMappingSurface.FirstMovableGridControl;
                            string source = _controlMappingSurface.FirstMovableGridControl.GridControl.
                                GetCellString((int)hitTest.RowIndex, _controlMappingSurface.FirstMovableGridControl.ColumnNameIndex);
                            // The payload is the plain column name string; the DragOver handlers
                            // accept only string data, and the drop target looks the name up in
                            // the other table.
                            _controlMappingSurface.FirstMovableGridControl.DoDragDrop(source, DragDropEffects.Link);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Rejects drags that began on this grid and drags without string data; anything else shows
        /// the link effect that DragDrop requires.
        /// </summary>
        private void FirstMovableGridControl_DragOver(object sender, DragEventArgs e)
        {
            if (sender == _dragStartedFrom)
            {
                e.Effect = DragDropEffects.None;
                return;
            }
            else if (!e.Data.GetDataPresent(typeof(string)))
            {
                e.Effect = DragDropEffects.None;
                return;
            }
            e.Effect = DragDropEffects.Link;
        }

        /// <summary>
        /// A second-table column dropped on a first-table row: the drop point is converted from
        /// screen to grid coordinates, and the row under it becomes the first-table side of the new
        /// mapping.
        /// </summary>
        private void FirstMovableGridControl_DragDrop(object sender, DragEventArgs e)
        {
            if (e.Data.GetDataPresent(typeof(string)))
            {
                if (e.Effect == DragDropEffects.Link)
                {
                    Point location = _controlMappingSurface.FirstMovableGridControl.GridControl.PointToClient(new Point(e.X, e.Y));
                    HitTestInfo hitTest = _controlMappingSurface.FirstMovableGridControl.GridControl.HitTest(location.X, location.Y);
                    if (hitTest.RowIndex >= 0)
                    {
                        // SIMPLE DROP
                        string source = (string)e.Data.GetData(typeof(string));
                        string destination = _controlMappingSurface.FirstMovableGridControl.GridControl.
                            GetCellString((int)hitTest.RowIndex, _controlMappingSurface.FirstMovableGridControl.ColumnNameIndex);

                        // One args object is shared by every prompt in this drop, so a cancel at
                        // any step stops all later steps, including the final create.
                        BeforeMappingEventArgs args = new BeforeMappingEventArgs(
                            _firstTableColumns[destination], _secondTableColumns[source]);

                        // if dragged from source, need to make sure removing is allowed before checking destination.
                        // if cannot remove source, don't allow deleting of destination requests from event.
                        foreach (DtsSurfaceConnection connection in _controlMappingSurface.Connections)
                        {
                            // Looks for an existing link that already ends at the dragged
                            // second-table column; it is deleted by its first-table source name,
                            // and the loop stops at the first match.
                            if (connection.DestinationConnectorControl == _controlMappingSurface.SecondMovableGridControl &&
                                (string)((SurfaceConnection)connection).DestinationConnectorObject == source)
                            {
                                RaiseBeforeMappingDeletedEvent(ref args);
                                if (!args.Cancelled)
                                {
                                    _controlMappingSurface.DeleteConnectors((string)((SurfaceConnection)connection).SourceConnectorObject);
                                }
                                break;
                            }
                        }

                        // if dragged to dest, need to make sure removing is allowed on source before checking destination.
                        // if cannot remove source, don't allow deleting of destination requests from event.
                        if (!args.Cancelled)
                        {
                            foreach (DtsSurfaceConnection connection in _controlMappingSurface.Connections)
                            {
                                if (connection.SourceConnectorControl == _controlMappingSurface.FirstMovableGridControl &&
                                (string)((SurfaceConnection)connection).SourceConnectorObject == destination)
                                {
                                    RaiseBeforeMappingDeletedEvent(ref args);
                                    if (!args.Cancelled)
                                    {
                                        _controlMappingSurface.DeleteConnectors((string)((SurfaceConnection)connection).SourceConnectorObject);
                                    }
                                    break;
                                }
                            }
                        }

                        // final event to make sure that adding is allowed
                        if (!args.Cancelled)
                        {
                            // Only after every needed deletion was allowed is BeforeMappingCreated
                            // asked, and the connector is added with the first-table column first.
                            RaiseBeforeMappingCreatedEvent(ref args);
                            if (!args.Cancelled)
                            {
                                _controlMappingSurface.AddConnector(destination, source);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same press tracking as the first grid, stored in grid coordinates.
        /// </summary>
        private void SecondMovableGridControl_MouseDown(object sender, MouseEventArgs e)
        {
            _dragStartedAt = new Point(e.X, e.Y);
        }

        private void SecondMovableGridControl_MouseUp(object sender, MouseEventArgs e)
        {
            _dragStartedAt = Point.Empty;
        }

        /// <summary>
        /// Mirror of the first grid's MouseMove, reading names and columns from the second grid and
        /// the second table.
        /// </summary>
        private void SecondMovableGridControl_MouseMove(object sender, MouseEventArgs e)
        {
            HitTestInfo hitTest = _controlMappingSurface.SecondMovableGridControl.GridControl.HitTest(e.X, e.Y);
            if (hitTest.RowIndex >= 0)
            {
                if (hitTest.RowIndex != _toolTipRowIndex || _toolTipOverControl != (Control)sender)
                {
                    _toolTipOverControl = (Control)sender;
                    _toolTipRowIndex = hitTest.RowIndex;

                    string columnName = _controlMappingSurface.SecondMovableGridControl.GridControl.
                        GetCellString((int)hitTest.RowIndex, _controlMappingSurface.SecondMovableGridControl.ColumnNameIndex);
                    ColumnInformation column = _secondTableColumns[columnName];

                    _toolTipTitle = column.Name;
                    _toolTipContents = SSISUtility.DataTypeInformation.BuildDescription(
                        column.DataType, column.Length, column.Scale, column.Precision, column.CodePage);
                }
            }
            
            // create a drag object when left mouse is down and mouse has moved dragging distance
            if ((e.Button & MouseButtons.Left) == MouseButtons.Left)
            {
                Size dragDifference = new Size(Math.Abs(_dragStartedAt.X - e.X), Math.Abs(_dragStartedAt.Y - e.Y));
                if (_dragStartedAt != Point.Empty)
                {
                    if (dragDifference.Width > SystemInformation.DragSize.Width / 2 ||
                        dragDifference.Height > SystemInformation.DragSize.Height / 2)
                    {
                        hitTest = _controlMappingSurface.SecondMovableGridControl.GridControl.HitTest(_dragStartedAt.X, _dragStartedAt.Y);
                        if (hitTest.RowIndex >= 0)
                        {
                            // The inner GridControl is stored because the second grid's DragOver
                            // handler is attached to that control, so this is the sender it sees
                            // when a drag returns to its own grid.
                            _dragStartedFrom = _controlMappingSurface.SecondMovableGridControl.GridControl;
                            string source = _controlMappingSurface.SecondMovableGridControl.GridControl.
                                GetCellString((int)hitTest.RowIndex, _controlMappingSurface.SecondMovableGridControl.ColumnNameIndex);
                            _controlMappingSurface.SecondMovableGridControl.DoDragDrop(source, DragDropEffects.Link);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Rejects drags that began on this grid and drags without string data; anything else shows
        /// the link effect that DragDrop requires.
        /// </summary>
        private void SecondMovableGridControl_DragOver(object sender, DragEventArgs e)
        {
            if (sender == _dragStartedFrom)
            {
                e.Effect = DragDropEffects.None;
                return;
            }
            else if (!e.Data.GetDataPresent(typeof(string)))
            {
                e.Effect = DragDropEffects.None;
                return;
            }
            e.Effect = DragDropEffects.Link;
        }

        /// <summary>
        /// A first-table column dropped on a second-table row: the dragged name is the source and
        /// the row under the drop point the destination.
        /// </summary>
        private void SecondMovableGridControl_DragDrop(object sender, DragEventArgs e)
        {
            if (e.Data.GetDataPresent(typeof(string)))
            {
                if (e.Effect == DragDropEffects.Link)
                {
                    Point location = _controlMappingSurface.SecondMovableGridControl.GridControl.PointToClient(new Point(e.X, e.Y));
                    HitTestInfo hitTest = _controlMappingSurface.SecondMovableGridControl.GridControl.HitTest(location.X, location.Y);
                    if (hitTest.RowIndex >= 0)
                    {
                        string source = (string)e.Data.GetData(typeof(string));
                        string destination = _controlMappingSurface.SecondMovableGridControl.GridControl.
                            GetCellString((int)hitTest.RowIndex, _controlMappingSurface.SecondMovableGridControl.ColumnNameIndex);

                        // Built with the dragged first-table column and the target second-table
                        // column; the same args object carries any cancel through every step
                        // below.
                        BeforeMappingEventArgs args = new BeforeMappingEventArgs(
                            _firstTableColumns[source], _secondTableColumns[destination]);

                        // if dragged from source, need to make sure removing is allowed before checking destination.
                        // if cannot remove source, don't allow deleting of destination requests from event.
                        foreach (DtsSurfaceConnection connection in _controlMappingSurface.Connections)
                        {
                            // An existing link from the dragged first-table column is removed
                            // first, deleting connectors by that column name, if
                            // BeforeMappingDeleted allows it.
                            if (connection.SourceConnectorControl == _controlMappingSurface.FirstMovableGridControl &&
                                (string)((SurfaceConnection)connection).SourceConnectorObject == source)
                            {
                                RaiseBeforeMappingDeletedEvent(ref args);
                                if (!args.Cancelled)
                                {
                                    _controlMappingSurface.DeleteConnectors(source);
                                }
                                break;
                            }
                        }

                        // if dragged to dest, need to make sure removing is allowed on source before checking destination.
                        // if cannot remove source, don't allow deleting of destination requests from event.
                        if (!args.Cancelled)
                        {
                            foreach (DtsSurfaceConnection connection in _controlMappingSurface.Connections)
                            {
                                // Then any link already ending at the target second-table row is
                                // removed by its own first-table source name.
                                if (connection.DestinationConnectorControl == _controlMappingSurface.SecondMovableGridControl &&
                                (string)((SurfaceConnection)connection).DestinationConnectorObject == destination)
                                {
                                    RaiseBeforeMappingDeletedEvent(ref args);
                                    if (!args.Cancelled)
                                    {
                                        _controlMappingSurface.DeleteConnectors((string)((SurfaceConnection)connection).SourceConnectorObject);
                                    }
                                    break;
                                }
                            }
                        }

                        // final event to make sure that adding is allowed
                        if (!args.Cancelled)
                        {
                            // Creation is asked last and drawn as source then destination,
                            // matching how GetMappingList reads connections back.
                            RaiseBeforeMappingCreatedEvent(ref args);
                            if (!args.Cancelled)
                            {
                                _controlMappingSurface.AddConnector(source, destination);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// While suspended, Before events cannot cancel, so changes made through AddMapping,
        /// RemoveAllMappings or drops go ahead without subscribers being asked or told.
        /// </summary>
        public void SuspendEvents()
        {
            _eventsSuspended = true;
        }

        public void ResumeEvents()
        {
            _eventsSuspended = false;
        }

        /// <summary>
        /// Detaches the handlers the two-table constructor attached, so the surface no longer
        /// drives this wrapper; the timer and the checkbox handler are left as they are.
        /// </summary>
        public void RemoveAllEvents()
        {
            _controlMappingSurface.MouseLeave -= new EventHandler(_controlMappingSurface_MouseLeave);
            _controlMappingSurface.SurfaceConnectionRemoved -= new SurfaceConnectionRemovedEventHandler(_controlMappingSurface_SurfaceConnectionRemoved);
            _controlMappingSurface.SurfaceConnectionAdded -= new SurfaceConnectionAddedEventHandler(_controlMappingSurface_SurfaceConnectionAdded);
            _controlMappingSurface.DeleteConnectorsEvent -= new DeleteConnectorsEventHandler(_controlMappingSurface_DeleteConnectorsEvent);
            _controlMappingSurface.SelectedSurfaceConnectionAdded -=
                new SelectedSurfaceConnectionAddedEventHandler(_controlMappingSurface_SelectedSurfaceConnectionAdded);
            _controlMappingSurface.SelectedSurfaceConnectionRemoved -=
                new SelectedSurfaceConnectionRemovedEventHandler(_controlMappingSurface_SelectedSurfaceConnectionRemoved);
            _controlMappingSurface.FirstMovableGridControl.GridControl.MouseDown -= new MouseEventHandler(FirstMovableGridControl_MouseDown);
            _controlMappingSurface.FirstMovableGridControl.GridControl.MouseUp -= new MouseEventHandler(FirstMovableGridControl_MouseUp);
            _controlMappingSurface.FirstMovableGridControl.GridControl.MouseMove -= new MouseEventHandler(FirstMovableGridControl_MouseMove);
            _controlMappingSurface.SecondMovableGridControl.GridControl.MouseDown -= new MouseEventHandler(SecondMovableGridControl_MouseDown);
            _controlMappingSurface.SecondMovableGridControl.GridControl.MouseUp -= new MouseEventHandler(SecondMovableGridControl_MouseUp);
            _controlMappingSurface.SecondMovableGridControl.GridControl.MouseMove -= new MouseEventHandler(SecondMovableGridControl_MouseMove);
            _controlMappingSurface.FirstMovableGridControl.DragOver -= new DragEventHandler(FirstMovableGridControl_DragOver);
            _controlMappingSurface.FirstMovableGridControl.DragDrop -= new DragEventHandler(FirstMovableGridControl_DragDrop);
            _controlMappingSurface.SecondMovableGridControl.GridControl.DragOver -= new DragEventHandler(SecondMovableGridControl_DragOver);
            _controlMappingSurface.SecondMovableGridControl.GridControl.DragDrop -= new DragEventHandler(SecondMovableGridControl_DragDrop);
        }

        #region Events

        /// <summary>
        /// Serializable mapping structure
        /// </summary>
        [Serializable()]
        public struct Mapping
        {
            /// <summary>
            /// Holds full ColumnInformation for both sides; the name properties read through to
            /// them.
            /// </summary>
            private ColumnInformation _firstColumn;
            private ColumnInformation _secondColumn;

            public Mapping(ColumnInformation firstColumn, ColumnInformation secondColumn)
            {
                _firstColumn = firstColumn;
                _secondColumn = secondColumn;
            }

            public string FirstColumnName { get { return _firstColumn.Name; } }
            public string SecondColumnName { get { return _secondColumn.Name; } }
            public ColumnInformation SecondColumnInformation { get { return _secondColumn; } }
            public ColumnInformation FirstColumnInformation { get { return _firstColumn; } }

            /// <summary>
            /// Produces text such as "A (12) &lt;-&gt; B (40)", with each column's name followed by
            /// its LineageID.
            /// </summary>
            public override string ToString()
            {
                return _firstColumn.Name + " (" + _firstColumn.LineageID.ToString() + ") <-> " + 
                    _secondColumn.Name  + " (" + _secondColumn.LineageID.ToString() + ")";
            }
        }

        /// <summary>
        /// List of all built mappings
        /// </summary>
        public class MappingList : List<Mapping>
        {
            /// <summary>
            /// Wraps the pair in a new Mapping and appends it; duplicates are not checked, so the
            /// same pair can appear twice.
            /// </summary>
            public void AddMapping(ColumnInformation firstColumn, ColumnInformation secondColumn)
            {
                Mapping newMapping = new Mapping(firstColumn, secondColumn);
                Add(newMapping);
            }

            /// <summary>
            /// Reports only the count, for example "3 items" for three mappings.
            /// </summary>
            public override string ToString()
            {
                return this.Count.ToString() + " items";
            }
        }

        /// <summary>
        /// Raise the BeforeMappingCreated event
        /// </summary>
        /// <param name="e"></param>
        protected virtual void RaiseBeforeMappingCreatedEvent(ref BeforeMappingEventArgs e)
        {
            // Handlers get the args by ref and may replace them, so the caller reads Cancelled
            // from whatever object comes back.
            try
            {
                if (!_eventsSuspended && BeforeMappingCreated != null)
                {
                    BeforeMappingCreated(_controlMappingSurface, ref e);
                }
            }
            catch
            {
                // A handler exception stops at a breakpoint when a debugger is attached, then is
                // rethrown with its stack intact, so the add or delete the caller was preparing
                // does not happen.
                if (Debugger.IsAttached)
                {
                    Debugger.Break();
                }
                throw;
            }
        }

        /// <summary>
        /// Raise the BeforeMappingDeleted event
        /// </summary>
        /// <param name="e"></param>
        protected virtual void RaiseBeforeMappingDeletedEvent(ref BeforeMappingEventArgs e)
        {
            // Same suspension check, debugger break and rethrow as the create event; a refusal
            // here keeps the connection in place.
            try
            {
                if (!_eventsSuspended && BeforeMappingDeleted != null)
                {
                    BeforeMappingDeleted(_controlMappingSurface, ref e);
                }
            }
            catch
            {
                if (Debugger.IsAttached)
                {
                    Debugger.Break();
                }
                throw;
            }
        }

        /// <summary>
        /// Raise the AfterMappingCreated event
        /// </summary>
        /// <param name="e"></param>
        protected virtual void RaiseAfterMappingCreatedEvent(AfterMappingEventArgs e)
        {
            // Reports a connection already on the surface; any exception from a subscriber reaches
            // the surface code that raised SurfaceConnectionAdded.
            try
            {
                if (!_eventsSuspended && AfterMappingCreated != null)
                {
                    AfterMappingCreated(_controlMappingSurface, e);
                }
            }
            catch
            {
                if (Debugger.IsAttached)
                {
                    Debugger.Break();
                }
                throw;
            }
        }

        /// <summary>
        /// Raise the AfterMappingDeleted event
        /// </summary>
        /// <param name="e"></param>
        protected virtual void RaiseAfterMappingDeletedEvent(AfterMappingEventArgs e)
        {
            // Reports a connection already removed; exceptions from subscribers are rethrown to
            // the surface.
            try
            {
                if (!_eventsSuspended && AfterMappingDeleted != null)
                {
                    AfterMappingDeleted(_controlMappingSurface, e);
                }
            }
            catch
            {
                if (Debugger.IsAttached)
                {
                    Debugger.Break();
                }
                throw;
            }
        }

        /// <summary>
        /// Passes on a checkbox change as the first-table column and its new state, subject to the
        /// same suspension flag.
        /// </summary>
        protected virtual void RaiseAfterCheckEvent(AfterCheckEventArgs e)
        {
            try
            {
                if (!_eventsSuspended && AfterChecked != null)
                {
                    AfterChecked(_controlMappingSurface, e);
                }
            }
            catch
            {
                if (Debugger.IsAttached)
                {
                    Debugger.Break();
                }
                throw;
            }
        }

        /// <summary>
        /// Before handlers take their args by ref so a subscriber's change to Cancelled, or its
        /// replacement of the args, reaches the caller that tests it.
        /// </summary>
        public delegate void BeforeMappingEventHandler(object sender, ref BeforeMappingEventArgs e);
        public delegate void AfterMappingEventHandler(object sender, AfterMappingEventArgs e);
        public delegate void AfterCheckEventHandler(object sender, AfterCheckEventArgs e);

        #endregion
    }
}
