/*
 * Refreshes data connections and pivot tables of an Excel workbook through COM interop and saves
 * it, reporting progress to an IEventContainer and to Trace. RefreshWorkbook checks that the file
 * exists and can be opened for writing, then passes a callback to the inherited UsingWorkbook. The
 * callback rejects a read-only workbook, runs RunRefresh, stamps the workbook's Comments with
 * timing, waits and saves. RunRefresh chooses what to refresh, refreshes the chosen connections
 * synchronously by switching off background queries for the duration, and then refreshes pivot
 * tables on the chosen sheets.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using Microsoft.Office.Interop.Excel;
using Excel = Microsoft.Office.Interop.Excel;

namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
    
    // ReSharper disable once InconsistentNaming
    // ReSharper disable once ClassNeverInstantiated.Global
    public class ExcelRefresher : ComHelpers
    {
        public delegate void FireInformationHandler(string message);
        /// <summary>
        /// Receives every progress message through OnFireInformation; the constructor stores it
        /// without a null check.
        /// </summary>
        private  readonly IEventContainer _container;

        private void OnFireInformation(string message)
        {
            _container.FireInformation(message);
        }

        public ExcelRefresher(IEventContainer container)
        {
            _container = container;
        }

        /// <summary>
        /// Only IOException counts as locked; other failures such as UnauthorizedAccessException
        /// propagate. OpenWrite creates a missing file, which is why RefreshWorkbook checks
        /// File.Exists before calling this.
        /// </summary>
        public bool IsFileLocked(FileInfo file)
        {
            try
            {
                using (file.OpenWrite())
                {
                }
            }
            catch (IOException)
            {
                return true;
            }
            return false; //file is not locked
        }

        public bool IsFileLocked(string path)
        {
            var file = new FileInfo(path);
            return IsFileLocked(file);
        }

        /// <summary>
        /// Both lists may be empty but not null; when both are empty everything in the workbook is
        /// refreshed, as decided in RunRefresh.
        /// </summary>
        public void RefreshWorkbook(string sourcePath, List<string> connectionsToRefresh, List<string> pivotSheetsToRefresh, int pivotRefreshWaitSeconds)
        {
            if (connectionsToRefresh == null) throw new ArgumentNullException("connectionsToRefresh");
            if (pivotSheetsToRefresh == null) throw new ArgumentNullException("pivotSheetsToRefresh");
            if (!File.Exists(sourcePath)) { throw new FileNotFoundException(sourcePath); }
            if (IsFileLocked(sourcePath))
            {
                throw new FileInUseException("Cannot open " + sourcePath + " for writing. File is in use.");
            }

            // Taken before UsingWorkbook is called, so the reported durations cover everything
            // from this point to each message.
            DateTime startTime = DateTime.Now;
            
            UsingWorkbook(sourcePath, pivotRefreshWaitSeconds,_container,
                book =>
                {
                    // A read-only workbook is reported and rejected with FileInUseException before
                    // any refresh, so nothing is refreshed or saved.
                    if(book.ReadOnly)
                    {
                        OnFireInformation(string.Format("Skipping file (open by another user) : {0}",sourcePath));
                        Trace.TraceWarning("Skipping file (open by another user) : {0}", sourcePath);
                        throw new FileInUseException(string.Format("'{0}' is in Read Only mode. Please close down any other instances of excel using this file before executing.", sourcePath));
                    }
                    RunRefresh(book,connectionsToRefresh,pivotSheetsToRefresh);
                    OnFireInformation(string.Format("Refreshed {1}  - Duration: {0}",(DateTime.Now - startTime),book.Name));
                    Trace.TraceInformation("Refreshed {1}  - Duration: {0}", (DateTime.Now - startTime), book.Name);
                    // The duration uses mm:ss, the minutes and seconds components of the TimeSpan,
                    // so a run of 1 h 5 min 10 s shows as 05:10; the current time shows as day,
                    // abbreviated month and hours:minutes.
                    book.Comments = string.Format("Refreshed: {1:dd MMM, HH\\:mm}  Duration: {0:mm\\:ss}", (DateTime.Now - startTime), DateTime.Now);
                    
                    // Waits pivotRefreshWaitSeconds*1000 ms before saving, so 30 gives 30000 ms; 0
                    // skips the wait, and a negative count gives a negative millisecond value that
                    // Thread.Sleep rejects.
                    Thread.Sleep(pivotRefreshWaitSeconds*1000);
                   
                    book.Save();
                });
        }

        private void RunRefresh(Excel.Workbook workbook, List<string> connectionsToRefresh, List<string> pivotSheetsToRefresh)
        {
            // When both lists are empty, every connection name and every worksheet holding at
            // least one pivot table are used. The connection list is replaced by a new local list,
            // but the sheet names are appended to the list the caller passed in, so that caller's
            // list is no longer empty afterwards.
            if (connectionsToRefresh.Count ==0 && pivotSheetsToRefresh.Count==0)
            { 
                connectionsToRefresh = (from Excel.WorkbookConnection connection in workbook.Connections select connection.Name).ToList();
                pivotSheetsToRefresh.AddRange(from sheet in workbook.Sheets.OfType<Excel.Worksheet>()
                                               where ((PivotTables)sheet.PivotTables()).Count > 0
                                               select sheet.Name);
            }
            // Connections go first so the pivot tables refreshed afterwards read the newly loaded
            // data.
            RefreshConnections(workbook, connectionsToRefresh);
            RefreshPivotTableSheets(workbook, pivotSheetsToRefresh);

        }

        private void RefreshPivotTableSheets(Excel.Workbook workbook, List<string> pivotSheetsToRefresh)
        {
            

            // Only worksheets whose name is in the list and that hold at least one pivot table are
            // visited; listed names with no matching sheet are ignored.
            foreach (var powerPivotTables in from sheet in workbook.Sheets.OfType<Worksheet>()
                                             where pivotSheetsToRefresh.Contains(sheet.Name)
                                             select (PivotTables)sheet.PivotTables()
                                                 into tables where tables.Count > 0 select tables)
            {
                OnFireInformation(string.Format("Refreshing Power Pivot Sheet '{0}'", ((Worksheet)powerPivotTables.Parent).Name));
                // COM collections are indexed from 1, hence the loop from 1 to Count inclusive.
                for (int i = 1; i <= powerPivotTables.Count; i++)
                {
                    OnFireInformation(string.Format("Refreshing Power Pivot Table '{0}'", powerPivotTables.Item(i).Name));
                    powerPivotTables.Item(i).RefreshTable();
                }
            }
            
        }

        /// <summary>
        /// Connections are visited in workbook order, not list order; listed names missing from the
        /// workbook and connection types other than OLEDB and ODBC are skipped. With
        /// BackgroundQuery off, Refresh returns only once the data has loaded; connections that had
        /// it on get a queued action that turns it back on after all refreshes.
        /// </summary>
        private void RefreshConnections(Excel.Workbook workbook, List<string> connectionsToRefresh)
        {
            var connectionQueue = new List<Action>();
            foreach (var connection in from Excel.WorkbookConnection connection in workbook.Connections
                                       where connectionsToRefresh.Contains(connection.Name)
                                       select connection)
            {
                switch (connection.Type)
                {
                    case XlConnectionType.xlConnectionTypeOLEDB:
                        // The workbook's data model connection is excluded from this path and not
                        // refreshed here.
                        if (connection.Name != "ThisWorkbookDataModel")
                        {
                            try
                            {
                                // OLAP connections keep their BackgroundQuery setting. An
                                // ArgumentException while reading or setting these properties is
                                // swallowed, and the refresh below still runs with whatever
                                // setting is then in effect.
                                if (!connection.OLEDBConnection.OLAP)
                                {
                                    if (connection.OLEDBConnection.BackgroundQuery)
                                    {
                                        // foreach gives each iteration its own connection
                                        // variable, so each queued lambda restores the connection
                                        // it was created for.
                                        connectionQueue.Add(() => connection.OLEDBConnection.BackgroundQuery = true);
                                    }
                                    connection.OLEDBConnection.BackgroundQuery = false;
                                }
                            }
                            catch (ArgumentException)
                            { 
                            }

                            OnFireInformation(string.Format("Refreshing connection {0}", connection.Name));
                            Trace.TraceInformation("Refreshing connection {0}", connection.Name);
                            connection.OLEDBConnection.Refresh();
                            OnFireInformation(string.Format("Done refreshing connection {0}",connection.Name));
                        }
                        break;
                    case XlConnectionType.xlConnectionTypeODBC:
                        if (connection.ODBCConnection.BackgroundQuery)
                        {
                            connectionQueue.Add(() => connection.ODBCConnection.BackgroundQuery = true);
                        }
                        connection.ODBCConnection.BackgroundQuery = false;

                        Trace.TraceInformation("Refreshing connection {0}", connection.Name);
                        OnFireInformation(string.Format("Refreshing connection {0}", connection.Name));
                        connection.ODBCConnection.Refresh();
                        OnFireInformation(string.Format("Done refreshing connection {0}", connection.Name));
                        
                        break;
                }
            }
            // Restores run only after every refresh; connections that started with BackgroundQuery
            // off stay off.
            foreach (var runLater in connectionQueue)
            {
                runLater();
            }
        }

        /// <summary>
        /// Prepares every OLEDB and ODBC connection as RefreshConnections does, but without
        /// catching ArgumentException, then makes one workbook.RefreshAll call before running the
        /// restores.
        /// </summary>
        private void RefreshAll(Excel.Workbook workbook)
        {

            Trace.TraceInformation("Refreshing {0}", workbook.Name);
            OnFireInformation(string.Format("Refreshing all connections and pivot tables in {0}", workbook.Name));
            var connectionCallback = new List<Action>();
            foreach (Excel.WorkbookConnection connection in workbook.Connections)
            {
                switch (connection.Type)
                {
                    case XlConnectionType.xlConnectionTypeOLEDB:
                        if (connection.Name != "ThisWorkbookDataModel")
                        {
                            if (!connection.OLEDBConnection.OLAP)
                            {
                                if (connection.OLEDBConnection.BackgroundQuery)
                                {
                                    connectionCallback.Add(() => connection.OLEDBConnection.BackgroundQuery = true);
                                }
                                connection.OLEDBConnection.BackgroundQuery = false;
                            }
                            OnFireInformation(string.Format("Connection '{0}' added to be refreshed",connection.Name));
                            
                        }
                        break;
                    case XlConnectionType.xlConnectionTypeODBC:
                        if (connection.ODBCConnection.BackgroundQuery)
                        {
                            connectionCallback.Add(() => connection.ODBCConnection.BackgroundQuery = true);
                        }
                        connection.ODBCConnection.BackgroundQuery = false;
                        OnFireInformation(string.Format("Connection '{0}' added to be refreshed", connection.Name));
                        break;
                }
            }
            OnFireInformation(string.Format("Calling RefreshAll on '{0}'",workbook.Name));
            workbook.RefreshAll();
            OnFireInformation(string.Format("RefreshAll done on '{0}'", workbook.Name));
            foreach (var callback in connectionCallback)
            {

                callback();
            }
            OnFireInformation(string.Format("Waiting for '{0}' to finish query refresh.", workbook.Name));
        }
    }
}
