/*
 * Provides scoped helpers that run an action against a hidden Excel instance and then tear it
 * down. UsingWorkbook nests three layers: UsingExcel starts Excel, UsingAutomationApp records its
 * process, and UsingCOM wraps the opened workbook. Cleanup runs innermost first: the workbook is
 * closed and released, Excel is told to quit, its wrapper is released, the garbage collector is
 * run, and the process is killed if it is still alive. Each layer does its cleanup in a finally
 * block, so an exception from a caller's action still ends with Excel shut down.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.Office.Interop.Excel;
using Thread = System.Threading.Thread;
using TimeSpan = System.TimeSpan;

namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
    /// <summary>
    /// Holds only static members; ExcelRefresher derives from it so it can call these helpers
    /// without qualifying them.
    /// </summary>
    public abstract class ComHelpers
    {
        public static void UsingCOM<T>(T reference, Action<T> doThis) where T : class
        {
            // Same as the three-argument overload, but with no extra cleanup step before the
            // release.
            UsingCOM(reference, doThis, null);
        }

        public static void UsingCOM<T>(T reference, Action<T> doThis, Action<T> thenFinally) where T : class
        {
            // A null reference is a no-op: neither doThis nor thenFinally runs and nothing is
            // released.
            if (reference == null)
                return;

            try
            {
                doThis(reference);
            }
            finally
            {
                if (thenFinally == null)
                {
                    // ReleaseComObject returns the wrapper's remaining reference count, so looping
                    // until it reaches zero drops every reference at once; after this the
                    // reference must not be touched again.
                    while (Marshal.ReleaseComObject(reference) > 0)
                    {
                    }
                }
                else
                {
                    // The nested try makes the release happen even when thenFinally throws.
                    try
                    {
                        thenFinally(reference);
                    }
                    finally
                    {
                        while (Marshal.ReleaseComObject(reference) > 0)
                        {
                        }
                    }
                }
            }
        }

        public static void UsingAutomationApp<T>(T app, Func<T, IntPtr> fnGethWnd, Action<T, Process> doThis) where T : class
        {
            using (new OleMessageFilter())
            {
                // The window handle and process are resolved before doThis runs, so the finally
                // block can still find and kill the process after the COM object has been
                // released.
                var handle = fnGethWnd(app);
                var automationProcess = GetProcessFromHWnd(handle);
                try
                {
                    doThis(app, automationProcess);
                }
                finally
                {
                    // Every reference to the application wrapper is dropped here, before the
                    // process is checked.
                    while (Marshal.ReleaseComObject(app) > 0)
                    {
                    }
                    // Collecting and waiting for finalizers lets the wrappers of other COM objects
                    // created during doThis be finalized and release their references.
                    // GetTotalMemory(true) forces one more full collection.
                    GC.Collect();
                    GC.WaitForPendingFinalizers();
                    GC.GetTotalMemory(true);

                    try
                    {
                        // If Excel is still running after its references are gone, the process is
                        // killed. Any exception here is swallowed, for example when the process
                        // exits between the HasExited check and Kill.
                        if (!automationProcess.HasExited)
                        {
                            automationProcess.Kill();
                        }

                    }
                    catch
                    {
                    }
                }
            }

        }

        /// <summary>
        /// Deduces the process handle from the excel Hwnd, assumes that the Hwnd is on a full process and not a single window (ie it owns the process!)
        /// </summary>
        public static Process GetProcessFromHWnd(IntPtr hWnd)
        {
            // The native call writes the id of the process that owns the window into id.
            // GetProcessById throws if no process with that id is running.
            NativeMethods.GetWindowThreadProcessId(hWnd, out int id);
            return Process.GetProcessById(id);
        }

        public static void UsingExcel(Action<Application> doThis)
        {
            // Excel starts hidden with alerts off, so no dialog can block the automation.
            var excelApp = new ApplicationClass
            {
                Visible = false,
                DisplayAlerts = false
            };

            // Excel exposes Hwnd as an int, so it is wrapped in an IntPtr for UsingAutomationApp.
            UsingAutomationApp(excelApp, app => new IntPtr(app.Hwnd), (app, process) =>
            {
                app.MultiThreadedCalculation.Enabled = true;
                // IgnoreRemoteRequests stops other programs from attaching to this instance
                // through DDE while the work runs.
                app.IgnoreRemoteRequests = true;
                app.DisplayAlerts = false;

                try
                {
                    doThis(app);
                }
                finally
                {
                    // The flag is reset before Quit because Excel keeps this setting between
                    // sessions; leaving it on would carry over to later interactive use.
                    app.IgnoreRemoteRequests = false;
                    app.Quit();
                }
            });
        }


        /// <summary>
        /// Opens one workbook, waits pivotRefreshWaitSeconds, runs each action in doThisWork on it,
        /// then closes it without saving. Progress messages go both to the container and to Trace.
        /// </summary>
        public static void UsingWorkbook(string workbookFilePath, int pivotRefreshWaitSeconds, IEventContainer container, params Action<Workbook>[] doThisWork)
        {
            UsingExcel(
                        delegate (Application excelApp)
                        {
                            container.FireInformation(string.Format(CultureInfo.InvariantCulture, "Opening {0}", workbookFilePath));
                            Trace.TraceInformation("Opening {0}", workbookFilePath);
                            Workbook book;
                            try
                            {
                                // Opens the workbook writable, with links always updated, the
                                // read-only recommendation ignored and Notify turned off.
                                book = excelApp.Workbooks.Open(
                                                    workbookFilePath,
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
                            catch (Exception ex)
                            {
                                // The failure is reported and then rethrown; the finally blocks of
                                // UsingExcel still quit Excel.
                                container.FireInformation(string.Format(CultureInfo.InvariantCulture, "Error Opening {0} {1}", workbookFilePath, ex.Message));
                                Trace.TraceInformation("Error Opening {0} {1}", workbookFilePath, ex.Message);
                                throw;
                            }

                            Trace.TraceInformation("Opened {0}", workbookFilePath);
                            container.FireInformation(string.Format(CultureInfo.InvariantCulture, "Opened {0}", workbookFilePath));
                            UsingCOM(book, workBook =>
                                                {
                                                    // The wait message appears only when the workbook
                                                    // has a connection named ThisWorkbookDataModel, but
                                                    // the sleep below happens either way.
                                                    if (workBook.Connections.OfType<WorkbookConnection>()
                                                        .Any(c => c.Name == "ThisWorkbookDataModel"))
                                                    {
                                                        container.FireInformation(string.Format(
                                                                CultureInfo.InvariantCulture,
                                                                "Waiting {0} seconds to open {1} to allow pivot tables to open",
                                                                pivotRefreshWaitSeconds, workbookFilePath));
                                                    }

                                                    // For example, a value of 10 pauses for 10 seconds
                                                    // before the first action runs; 0 means no pause.
                                                    Thread.Sleep(TimeSpan.FromSeconds(pivotRefreshWaitSeconds));

                                                    try
                                                                {
                                                                    // Actions run in array order, and the first one that
                                                                    // throws stops the ones after it.
                                                                    for (var i = 0; i < doThisWork.Length; i++)
                                                                    {
                                                                        doThisWork[i](workBook);
                                                                    }
                                                                }
                                                    finally
                                                    {
                                                        container.FireInformation(string.Format(CultureInfo.InvariantCulture, "Closing {0}", workbookFilePath));
                                                        Trace.TraceInformation("Closing {0}", workbookFilePath);
                                                        // SaveChanges is false, so any change an action
                                                        // wants to keep must be saved by that action.
                                                        // UsingCOM then releases the workbook wrapper.
                                                        workBook.Close(false, Type.Missing, Type.Missing);
                                                    }
                                                });
                        });
        }
    }
}
