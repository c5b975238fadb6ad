/*
 * Opens a workbook in a hidden Excel instance when constructed, so that its connection names and
 * pivot-bearing sheet names can be listed. The Excel instance and workbook live in fields until
 * Close quits Excel, releases it and kills its process. If opening fails, the constructor closes
 * Excel and rethrows, so callers get either a ready reader or an exception.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.Office.Interop.Excel;

namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
    public class ExcelPropertiesReader
    {
        private readonly string _excelFile;
        private Workbook _book;
        private Application _application;

        /// <summary>
        /// An empty path also raises ArgumentNullException, and a path with no file behind it
        /// raises FileNotFoundException before Excel is started.
        /// </summary>
        public ExcelPropertiesReader(string excelFile)
        {
            if (string.IsNullOrEmpty(excelFile))
            {
                throw new ArgumentNullException("excelFile");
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
                // Close returns early if Excel never started, and swallows the workbook-close
                // failure if only the open failed.
                Close();
                throw;
            }
        }

        private void OpenWorkbook(string excelFile)
        {
            _application = new Application
            {
                Visible = false,
                DisplayAlerts = false
            };

            _application.MultiThreadedCalculation.Enabled = true;
            _application.IgnoreRemoteRequests = true;

            // Opens with links never updated, IgnoreReadOnlyRecommended true and Notify false,
            // matching the arguments in UsingWorkbook.
            _book = _application.Workbooks.Open(excelFile,
                                                 XlUpdateLinks.xlUpdateLinksNever,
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

        /// <summary>
        /// Returns the names of OLEDB and ODBC connections in workbook order. The data-model
        /// connection is skipped even if its type matches.
        /// </summary>
        public List<string> GetPowerQueryConnections()
        {
            var connections = new List<string>();
            foreach (WorkbookConnection connection in _book.Connections)
            {
                var isDataModel = connection.Name == "ThisWorkbookDataModel";
                if (!isDataModel)
                {
                    if (connection.Type == XlConnectionType.xlConnectionTypeOLEDB ||
                        connection.Type == XlConnectionType.xlConnectionTypeODBC)
                    {
                        connections.Add(connection.Name);
                    }
                }
            }
            return connections;
        }

        /// <summary>
        /// Names sheets holding at least one pivot table; only worksheets are examined.
        /// </summary>
        public List<string> GetPowerPivotSheets()
        {
            var pivots = new List<string>();
            foreach (Worksheet workSheet in _book.Sheets.OfType<Worksheet>())
            {
                // PivotTables called with Type.Missing returns the sheet's whole collection as an
                // object, so it must be cast before Count can be read.
                var pivotsOnSheet = ((PivotTables)workSheet.PivotTables(Type.Missing)).Count;
                if (pivotsOnSheet > 0)
                {
                    pivots.Add(workSheet.Name);                    
                }                
            }
            return pivots;
        }

        /// <summary>
        /// Takes an int because Excel's Hwnd property is an int.
        /// </summary>
        public static Process GetProcessFromHWnd(Int32 hWnd)
        {
            int processId;
            NativeMethods.GetWindowThreadProcessId(new IntPtr(hWnd), out processId);
            return Process.GetProcessById(processId);
        }

        public void Close()
        {
            if (_application == null)
            {
                return;
            }

            // The process is looked up before Quit and the release, while Hwnd can still be read.
            var process = GetProcessFromHWnd(_application.Hwnd);

            try
            { 
                // Any error while closing or quitting is swallowed so that the release, collection
                // and kill steps still run.
                _book.Close(false, _excelFile);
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
                GC.Collect();
                GC.WaitForPendingFinalizers();
                GC.GetTotalMemory(true);

                if (!process.HasExited)
                {
                    process.Kill();
                }
            }
        }
    }
}
