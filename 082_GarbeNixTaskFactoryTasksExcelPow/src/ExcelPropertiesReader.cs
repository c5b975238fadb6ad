/*
 * Opens one workbook in a hidden Excel instance and keeps it open so that its OLEDB/ODBC
 * connection names and its pivot-table worksheet names can be read. The constructor opens the
 * workbook, the getters read from it, and Close must be called afterwards to quit Excel, release
 * it and kill its process.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using Microsoft.Office.Interop.Excel;

namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
    public class ExcelPropertiesReader
    {
        private readonly string _excelFile;
        private Workbook _book;
        private Application _application;
        public ExcelPropertiesReader(string excelFile)
        {
            // An empty path also throws ArgumentNullException. The file must exist before Excel is
            // started.
            if (string.IsNullOrEmpty(excelFile))
            {
                throw new ArgumentNullException(nameof(excelFile));
            }
            _excelFile = excelFile;
            if (!File.Exists(_excelFile))
            {
                throw new FileNotFoundException(_excelFile);
            }
            try
            {
                OpenWorkbook(excelFile);
            }
            catch
            {
                // If opening fails, Close tears down whatever was created. When _book was never
                // assigned, its Close call throws inside Close's catch-all, so the release and
                // kill still run.
                Close();
                throw;
            }
        }

        private void OpenWorkbook(string excelFile)
        {
            _application = new ApplicationClass
            {
                Visible = false,
                DisplayAlerts = false
            };

            _application.MultiThreadedCalculation.Enabled = true;
            _application.IgnoreRemoteRequests = true;
            // Uses the same Open arguments as ComHelpers.UsingWorkbook: writable, links always
            // updated, read-only recommendation ignored.
            _book = _application.Workbooks.Open(
                excelFile,
                XlUpdateLinks.xlUpdateLinksAlways,
                false,
                Type.Missing,
                Type.Missing,
                Type.Missing,
                true,
                Type.Missing,
                Type.Missing,
                Type.Missing,
                false,
                Type.Missing,
                Type.Missing,
                Type.Missing,
                Type.Missing);

        }

        public List<string> GetPowerQueryConnections()
        {
            var items = new List<string>();
            // Returns the names of OLEDB and ODBC connections in workbook order. The data-model
            // connection and every other connection type are left out.
            foreach (WorkbookConnection connection in _book.Connections)
            {
                if (connection.Name == "ThisWorkbookDataModel")
                    continue;
                if (connection.Type == XlConnectionType.xlConnectionTypeOLEDB
                    || connection.Type == XlConnectionType.xlConnectionTypeODBC)
                {
                        items.Add(connection.Name);
                }
            }
            return items;
        }

        /// <summary>
        /// A worksheet is listed when it has at least one pivot table; a workbook with none gives
        /// an empty list.
        /// </summary>
        public List<string> GetPowerPivotSheets()
        {
            var list = new List<string>();
            foreach (var sheet in _book.Sheets)
            {
                // Chart sheets are not worksheets and are skipped.
                var worksheet = sheet as Worksheet;
                if (worksheet != null && ((PivotTables)worksheet.PivotTables()).Count > 0)
                {
                    list.Add(worksheet.Name);
                }
            }
            return list;
        }
        public static Process GetProcessFromHWnd(int hWnd)
        {
            // Excel's int Hwnd is wrapped in an IntPtr; see ComHelpers.GetProcessFromHWnd.
            NativeMethods.GetWindowThreadProcessId(new IntPtr(hWnd), out int id);
            return Process.GetProcessById(id);
        }
        public void Close()
        {
            // Does nothing if Excel was never created.
            if (_application == null)
                return;

            // The process is looked up first, while the application object is still usable.
            var cleanup = GetProcessFromHWnd(_application.Hwnd);
            try
            {
                // Closes without saving. Any error in closing or quitting is swallowed so the
                // cleanup in finally always runs.
                _book.Close(false, _excelFile, null);
                _application.IgnoreRemoteRequests = false;
                _application.Quit();
            }
            catch (Exception)
            {
            }
            finally
            {
                while (Marshal.ReleaseComObject(_application) > 0)
                {
                }

                // Lets leftover COM wrappers be finalized before the process check; same sequence
                // as ComHelpers.UsingAutomationApp.
                GC.Collect();
                GC.WaitForPendingFinalizers();
                GC.GetTotalMemory(true);

                if (!cleanup.HasExited)
                {
                    cleanup.Kill();
                }
            }
        }
    }
}
