using System;
using System.Data;
using DotLiquid;

namespace GarbeNix.TaskFactory.Components.Transforms.PackData
{
    /// <summary>
    /// Exposes one row of a test table to the template tester. Columns are looked up by name.
    /// </summary>
    internal class DataRowDrop : Drop
    {
        private readonly DataRow _dataRow;

        public DataRowDrop(DataRow dataRow)
        {
            _dataRow = dataRow;
        }

        public override object BeforeMethod(string method)
        {
            if (!_dataRow.Table.Columns.Contains(method) || _dataRow[method] == DBNull.Value)
            {
                return null;
            }

            return _dataRow[method].ToString();
        }
    }
}
