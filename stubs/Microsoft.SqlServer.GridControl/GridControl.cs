// Stand-in for Microsoft.SqlServer.Management.UI.Grid (SQL Server tools grid control): a one-column grid of
// rows with check boxes, carried by the stock CheckedListBox.
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Microsoft.SqlServer.Management.UI.Grid
{
    public class GridControl : CheckedListBox
    {
        public event CheckBoxStateChangedEventHandler CheckBoxStateChangedEvent;

        public GridControl()
        {
            CheckOnClick = true;
            IntegralHeight = false;
        }

        public HitTestInfo HitTest(int x, int y)
        {
            int index = IndexFromPoint(x, y);
            return new HitTestInfo(index == ListBox.NoMatches ? -1 : index);
        }

        public string GetCellString(int rowIndex, int columnIndex)
        {
            return rowIndex >= 0 && rowIndex < Items.Count ? Convert.ToString(Items[rowIndex]) : null;
        }

        public bool GetCheckBoxState(int columnIndex, int rowIndex)
        {
            return GetItemChecked(rowIndex);
        }

        protected override void OnItemCheck(ItemCheckEventArgs ice)
        {
            base.OnItemCheck(ice);
            // ItemCheck comes before the state changes: report once the new state is in place.
            BeginInvokeOrRun(() => CheckBoxStateChangedEvent?.Invoke(this, new CheckBoxStateChangedEventArgs(0, ice.Index)));
        }

        private void BeginInvokeOrRun(Action action)
        {
            if (IsHandleCreated) BeginInvoke(action); else action();
        }
    }

    public class HitTestInfo
    {
        public HitTestInfo(long rowIndex) { RowIndex = rowIndex; }
        public long RowIndex { get; private set; }
    }

    public class GridCellCollection : List<object>
    {
    }

    public class CheckBoxStateChangedEventArgs : EventArgs
    {
        public CheckBoxStateChangedEventArgs(int columnIndex, int rowIndex)
        {
            ColumnIndex = columnIndex;
            RowIndex = rowIndex;
        }
        public int ColumnIndex { get; private set; }
        public int RowIndex { get; private set; }
    }

    public delegate void CheckBoxStateChangedEventHandler(object sender, CheckBoxStateChangedEventArgs args);
}
