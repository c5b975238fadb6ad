namespace Microsoft.Office.Interop.Excel
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// One open workbook: its connections and sheets, refresh, save and close.
    /// </summary>
    [ComImport, Guid("000208DA-0000-0000-C000-000000000046"), TypeIdentifier]
    public interface Workbook
    {
        string Name { get; }
        bool ReadOnly { get; }
        string Comments { get; set; }
        Connections Connections { get; }
        Sheets Sheets { get; }
        void RefreshAll();
        void Save();
        void Close([Optional] object SaveChanges, [Optional] object Filename, [Optional] object RouteWorkbook);
    }
}
