/*
 * Refreshes a workbook's OLEDB and ODBC connections and its pivot tables, then saves it, reporting
 * progress through an IEventContainer. RefreshWorkbook checks its arguments and the file lock,
 * then opens the file through the inherited UsingWorkbook. Its action rejects read-only opens,
 * calls RunRefresh, stamps the workbook comments and saves. RunRefresh expands empty selections to
 * everything, then refreshes connections before pivot tables. Connections are refreshed
 * synchronously by clearing BackgroundQuery, and the original flags are put back afterwards
 * through deferred actions.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using Microsoft.Office.Interop.Excel;

namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
    public class ExcelRefresher : ComHelpers
    {
        public delegate void FireInformationHandler(string message);
        private readonly IEventContainer _container;
        /// <summary>
        /// Routes every progress message to the container given to the constructor.
        /// </summary>
        private void OnFireInformation(string message)
        {
            _container.FireInformation(message);
        }

        public ExcelRefresher(IEventContainer container)
        {
            _container = container;
        }

        /// <summary>
        /// A file counts as locked only when opening it for writing throws an IOException. Other
        /// errors, such as missing permission, propagate to the caller.
        /// </summary>
        public bool IsFileLocked(FileInfo file)
        {
            try
            {
                using (file.OpenWrite())
                {
                    return false;
                }
            }
            catch (IOException)
            {
                return true;
            }
        }

        public bool IsFileLocked(string path)
        {
            return IsFileLocked(new FileInfo(path));
        }

        /// <summary>
        /// Null lists, a missing file or a locked file all throw before Excel is started. Empty
        /// lists mean every connection and pivot sheet is refreshed.
        /// </summary>
        public void RefreshWorkbook(string sourcePath, List<string> connectionsToRefresh, List<string> pivotSheetsToRefresh, int pivotRefreshWaitSeconds)
        {
            if (connectionsToRefresh == null)
            {
                throw new ArgumentNullException(nameof(connectionsToRefresh));
            }
            if (pivotSheetsToRefresh == null)
            {
                throw new ArgumentNullException(nameof(pivotSheetsToRefresh));
            }
            if (!File.Exists(sourcePath))
                throw new FileNotFoundException(sourcePath);

            if (IsFileLocked(sourcePath))
                throw new FileInUseException("Cannot open " + sourcePath + " for writing. File is in use.");

            // Captured before Excel starts, so the reported duration includes starting Excel,
            // opening the file and the first wait.
            var startTime = DateTime.Now;
            UsingWorkbook(sourcePath, pivotRefreshWaitSeconds, _container,
                book =>
                {
                    // A read-only open means another process holds the file; throwing here makes
                    // UsingWorkbook close the file unsaved and quit Excel.
                    if (book.ReadOnly == true)
                    {
                        OnFireInformation($"Skipping file (open by another user) : {sourcePath}");
                        Trace.TraceWarning("Skipping file (open by another user) : {0}", sourcePath);
                        throw new FileInUseException($"'{sourcePath}' is in Read Only mode. Please close down any other instances of excel using this file before executing.");
                    }
                    RunRefresh(book, connectionsToRefresh, pivotSheetsToRefresh);

                    OnFireInformation($"Refreshed {book.Name}  - Duration: {DateTime.Now - startTime}");
                    Trace.TraceInformation("Refreshed {1}  - Duration: {0}", DateTime.Now - startTime, book.Name);
                    // For example, a run of 2 minutes 5 seconds gives "Duration: 02:05". The
                    // mm\:ss format shows only the minutes and seconds parts, so the hours part of
                    // a longer run does not appear.
                    book.Comments = $"Refreshed: {DateTime.Now:dd MMM, HH\\:mm}  Duration: {DateTime.Now - startTime:mm\\:ss}";
                    // This second pause comes before saving; the first came before the refresh
                    // started.
                    Thread.Sleep(pivotRefreshWaitSeconds * 1000);
                    //save the workbook with its new values
                    book.Save();
                });
        }

        private void RunRefresh(Workbook workbook, List<string> connectionsToRefresh, List<string> pivotSheetsToRefresh)
        {
            // Only when both selections are empty are they replaced with every connection name and
            // every worksheet that has pivot tables.
            if (connectionsToRefresh.Count == 0 && pivotSheetsToRefresh.Count == 0)
            {
                // The connection list is replaced with a new local list, but the pivot list is
                // filled in place, so the caller's pivot list gains these names.
                connectionsToRefresh = workbook.Connections
                    .Cast<WorkbookConnection>()
                    .Select(connection => connection.Name)
                    .ToList();

                pivotSheetsToRefresh.AddRange(workbook.Sheets
                    .OfType<Worksheet>()
                    .Where(sheet => ((PivotTables)sheet.PivotTables()).Count > 0)
                    .Select(sheet => sheet.Name));
            }

            // Connections are refreshed before pivot tables, so pivots read the new data.
            RefreshConnections(workbook, connectionsToRefresh);

            RefreshPivotTableSheets(workbook, pivotSheetsToRefresh);
        }

        /// <summary>
        /// Refreshes every pivot table on each selected worksheet that has at least one. Names that
        /// match no worksheet are ignored.
        /// </summary>
        private void RefreshPivotTableSheets(Workbook workbook, List<string> pivotSheetsToRefresh)
        {
            foreach (var pivotTables in workbook.Sheets
                                            .OfType<Worksheet>()
                                            .Where(sheet => pivotSheetsToRefresh.Contains(sheet.Name))
                                            .Select(sheet => (PivotTables)sheet.PivotTables())
                                            .Where(tables => tables.Count > 0))
            {
                OnFireInformation($"Refreshing Power Pivot Sheet '{((Worksheet)pivotTables.Parent).Name}'");
                // COM collections are 1-based, so j runs from 1 to Count inclusive.
                for (var j = 1; j <= pivotTables.Count; j++)
                {
                    OnFireInformation($"Refreshing Power Pivot Table '{pivotTables.Item(j).Name}'");
                    pivotTables.Item(j).RefreshTable();
                }
            }
        }

        private void RefreshConnections(Workbook workbook, List<string> connectionsToRefresh)
        {
            var asyncRefreshers = new List<Action>();
            // Only connections whose names are in the list are refreshed; listed names that are
            // not in the workbook are ignored.
            foreach (var connection in workbook.Connections.Cast<WorkbookConnection>()
                .Where(connection => connectionsToRefresh.Contains(connection.Name)))
            {
                // Only OLEDB and ODBC connections are refreshed; every other type falls through
                // the switch.
                switch (connection.Type)
                {
                    case XlConnectionType.xlConnectionTypeOLEDB:
                        // The data-model connection is never refreshed directly.
                        if (connection.Name != "ThisWorkbookDataModel")
                        {
                            try
                            {
                                // HACK: Ignore exceptions for OLAP connections
                                if (!connection.OLEDBConnection.OLAP)
                                {
                                    if (connection.OLEDBConnection.BackgroundQuery)
                                    {
                                        // Each deferred action captures its own connection,
                                        // because C# gives each foreach iteration a new loop
                                        // variable.
                                        asyncRefreshers.Add(() =>
                                                            {
                                                                connection.OLEDBConnection.BackgroundQuery = true;
                                                            });
                                    }
                                    // Turning BackgroundQuery off makes Refresh block until the
                                    // query finishes, so connections refresh one at a time.
                                    connection.OLEDBConnection.BackgroundQuery = false;
                                }
                            }
                            catch (ArgumentException)
                            {
                            }

                            OnFireInformation($"Refreshing connection {connection.Name}");
                            Trace.TraceInformation("Refreshing connection {0}", connection.Name);
                            // The refresh runs even if the OLAP check threw an ArgumentException.
                            connection.OLEDBConnection.Refresh();
                            OnFireInformation($"Done refreshing connection {connection.Name}");
                        }
                        break;
                    case XlConnectionType.xlConnectionTypeODBC:
                        // ODBC connections follow the same pattern, without the data-model or OLAP
                        // checks.
                        if (connection.ODBCConnection.BackgroundQuery)
                        {
                            asyncRefreshers.Add(() =>
                                    {
                                        connection.ODBCConnection.BackgroundQuery = true;
                                    });
                        }
                        connection.ODBCConnection.BackgroundQuery = false;
                        Trace.TraceInformation("Refreshing connection {0}", connection.Name);
                        OnFireInformation($"Refreshing connection {connection.Name}");
                        connection.ODBCConnection.Refresh();
                        OnFireInformation($"Done refreshing connection {connection.Name}");
                        break;
                }
            }

            //this set the setting back for some unknown reason
            foreach (var refresher in asyncRefreshers)
            {
                // Only connections that had BackgroundQuery on get it back; the others stay off.
                refresher();
            }
        }

        /// <summary>
        /// Turns off BackgroundQuery on every non-OLAP OLEDB connection and every ODBC connection,
        /// calls Workbook.RefreshAll, and then restores the flags. Unlike RefreshConnections, it
        /// does not filter by name.
        /// </summary>
        private void RefreshAll(Workbook workbook)
        {
            Trace.TraceInformation("Refreshing {0}", workbook.Name);
            OnFireInformation($"Refreshing all connections and pivot tables in {workbook.Name}");

            var asyncRefreshers = new List<Action>();
            foreach (WorkbookConnection connection in workbook.Connections)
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
                                    asyncRefreshers.Add(() =>
                                                {
                                                    //reset back to async the connection
                                                    connection.OLEDBConnection.BackgroundQuery = true;
                                                });
                                }
                                //make sure the connections are in the correct order, if this is a foreground query then let it run first
                                connection.OLEDBConnection.BackgroundQuery = false;
                            }

                            OnFireInformation($"Connection '{connection.Name}' added to be refreshed");
                        }
                        break;
                    case XlConnectionType.xlConnectionTypeODBC:
                        if (connection.ODBCConnection.BackgroundQuery)
                        {
                            asyncRefreshers.Add(() =>
                                    {
                                        connection.ODBCConnection.BackgroundQuery = true;
                                    });
                        }
                        connection.ODBCConnection.BackgroundQuery = false;
                        OnFireInformation($"Connection '{connection.Name}' added to be refreshed");
                        break;
                }
            }

            OnFireInformation($"Calling RefreshAll on '{workbook.Name}'");

            // One call refreshes every connection and pivot table in the workbook.
            workbook.RefreshAll();

            //refreshing all resets this to off, so turn it back on.
            OnFireInformation($"RefreshAll done on '{workbook.Name}'");
            // Restores BackgroundQuery on the connections that originally had it on, after
            // RefreshAll returns.
            foreach (var refresher in asyncRefreshers)
            {
                refresher();
            }

            OnFireInformation($"Waiting for '{workbook.Name}' to finish query refresh.");
        }
    }
}
