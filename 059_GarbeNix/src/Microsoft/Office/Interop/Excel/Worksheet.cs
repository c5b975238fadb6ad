namespace Microsoft.Office.Interop.Excel
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// One worksheet; PivotTables returns the sheet's PivotTables collection (or one table when an
    /// index is given).
    /// </summary>
    [ComImport, Guid("000208D8-0000-0000-C000-000000000046"), TypeIdentifier]
    public interface Worksheet
    {
        string Name { get; set; }
        object PivotTables([Optional] object Index);
    }
}
