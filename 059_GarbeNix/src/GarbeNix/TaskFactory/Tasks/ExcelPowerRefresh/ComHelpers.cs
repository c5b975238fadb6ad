/*
 * Runs work against Excel through COM interop and then tears it down. UsingWorkbook calls
 * UsingExcel, which calls UsingAutomationApp, which calls UsingCOM. Each layer wraps the caller's
 * delegate in its own try/finally. Cleanup therefore runs from the inside out: close the workbook,
 * quit Excel, release the COM references, force a garbage collection, and kill the Excel process
 * if it is still running. Exceptions from the caller's work still propagate after every finally
 * block has run.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using Microsoft.Office.Interop.Excel;

namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
    /// <summary>
    /// Holds only static members.
    /// </summary>
    public abstract class ComHelpers
    {
        /// <summary>
        /// Same as the three-argument overload, with no extra cleanup step before the release.
        /// </summary>
        public static void UsingCOM<T>(T reference, Action<T> doThis) where T : class
        {
            UsingCOM(reference, doThis, null);
        }

        public static void UsingCOM<T>(T reference, Action<T> doThis, Action<T> thenFinally) where T : class
        {
            // A null reference skips both delegates and the release, so nothing runs.
            if (reference == null)
            {
                return;
            }

            try
            {
                doThis(reference);
            }
            finally
            {
                if (thenFinally == null)
                {
                    // ReleaseComObject returns the remaining reference count, so looping until it
                    // reaches 0 drops every reference this runtime wrapper holds.
                    while (Marshal.ReleaseComObject(reference) > 0)
                    {
                    }
                }
                else
                {
                    try
                    {
                        // The caller's cleanup runs while the object is still usable; the inner
                        // finally still releases it if that cleanup throws.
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

        /// <summary>
        /// Resolves the process behind the application's window handle before any work starts, so
        /// the process can still be killed after the COM object is released.
        /// </summary>
        public static void UsingAutomationApp<T>(T app, Func<T, IntPtr> fnGethWnd, Action<T, Process> doThis) where T : class
        {
            // The OleMessageFilter instance is disposed only after the release, collection and
            // kill steps below have run.
            using (new OleMessageFilter())
            {
                // Reads the window handle while the COM object is still alive; it cannot be read
                // after the release loop.
                var process = GetProcessFromHWnd(fnGethWnd(app));

                try
                {
                    doThis(app, process);
                }
                finally
                {
                    while (Marshal.ReleaseComObject(app) > 0)
                    {
                    }
                    // Collecting and waiting for finalizers lets leftover runtime wrappers from
                    // intermediate COM calls release their references too.
                    GC.Collect();
                    GC.WaitForPendingFinalizers();
                    GC.GetTotalMemory(true);

                    try
                    {
                        // The process can exit between this check and the kill, so any error from
                        // Kill is swallowed.
                        if (!process.HasExited)
                        {
                            process.Kill();
                        }
                    }
                    catch
                    { }
                }
            }
        }

        public static Process GetProcessFromHWnd(IntPtr hWnd)
        {
            int processId;
            NativeMethods.GetWindowThreadProcessId(hWnd, out processId);
            return Process.GetProcessById(processId);
        }

        /// <summary>
        /// Creates a hidden Excel instance with alerts off and hands it to the caller. Excel's Hwnd
        /// is an int, so it is wrapped in an IntPtr for the process lookup.
        /// </summary>
        public static void UsingExcel(Action<Application> doThis)
        {
            var excelApp = new Application
            {
                Visible = false,
                DisplayAlerts = false
            };
            UsingAutomationApp(excelApp, app => new IntPtr(app.Hwnd),
                (app, process) =>
                    {
                        // Settings applied before the caller's work; DisplayAlerts is set again
                        // here inside the automation scope.
                        app.MultiThreadedCalculation.Enabled = true;
                        app.IgnoreRemoteRequests = true;
                        app.DisplayAlerts = false;
                        try
                        {
                            doThis(app);
                        }
                        finally
                        {
                            // Quit runs even when the work throws, before UsingAutomationApp
                            // releases the object and kills any process that is left.
                            app.IgnoreRemoteRequests = false;
                            app.Quit();
                        }
                    });
        }

        /// <summary>
        /// Opens one workbook, waits pivotRefreshWaitSeconds, then runs each action in doThisWork
        /// in order against it. The first action that throws stops the rest, but the workbook is
        /// still closed.
        /// </summary>
        public static void UsingWorkbook(string workbookFilePath, int pivotRefreshWaitSeconds, IEventContainer container, params Action<Workbook>[] doThisWork)
        {
            UsingExcel(excelApp =>
            {
                container.FireInformation(string.Format(CultureInfo.InvariantCulture, "Opening {0}", workbookFilePath));
                Trace.TraceInformation("Opening {0}", workbookFilePath);
                Workbook workbook;
                // The open is wrapped only so the failure can be reported to both the container
                // and Trace; rethrowing keeps the original exception and still lets Excel quit.
                try
                {
                    workbook = excelApp.Workbooks.Open(
                        workbookFilePath,
                        //Filename
                        XlUpdateLinks.xlUpdateLinksNever,
                        //UpdateLinks
                        false,
                        //ReadOnly
                        Type.Missing,
                        //Format
                        Type.Missing,
                        //Password
                        Type.Missing,
                        //WriteResPassword
                        true,
                        //IgnoreReadOnlyRecommended
                        Type.Missing,
                        //Origin
                        Type.Missing,
                        //Delimiter
                        Type.Missing,
                        //Editable
                        false,
                        //Notify
                        Type.Missing,
                        //Converter
                        Type.Missing,
                        //AddToMru
                        Type.Missing);
                    //Local
                }
                catch (Exception exception)
                {
                    container.FireInformation(string.Format(CultureInfo.InvariantCulture, "Error Opening {0} {1}", workbookFilePath, exception.Message));
                    Trace.TraceInformation("Error Opening {0} {1}", workbookFilePath, exception.Message);
                    throw;
                }

                Trace.TraceInformation("Opened {0}", workbookFilePath);
				container.FireInformation(string.Format(CultureInfo.InvariantCulture, "Opened {0}", workbookFilePath));

                // The workbook is released through UsingCOM once the close in its finally has run.
                UsingCOM(workbook, workBook =>
                {
                    // The data-model connection only changes the message; the sleep below happens
                    // in every case. For example, a value of 10 pauses 10 seconds, and 0 does not
                    // pause.
                    if (workBook.Connections.OfType<WorkbookConnection>().Any(c => c.Name == "ThisWorkbookDataModel"))
                    {
                        container.FireInformation(string.Format(CultureInfo.InvariantCulture, "Waiting {0} seconds to open {1} to allow pivot tables to open", pivotRefreshWaitSeconds, workbookFilePath));
                    }

                    // A negative wait gives a negative TimeSpan, which makes Thread.Sleep throw
                    // before any action runs.
                    Thread.Sleep(TimeSpan.FromSeconds(pivotRefreshWaitSeconds));
                    try
                    {
                        foreach (var thisWork in doThisWork)
                        {
                            thisWork(workBook);
                        }
                    }
                    finally
                    {
                        container.FireInformation(string.Format(CultureInfo.InvariantCulture, "Closing {0}", workbookFilePath));
                        Trace.TraceInformation("Closing {0}", workbookFilePath);
                        // Closes with SaveChanges set to false, so only changes the actions saved
                        // themselves are kept.
                        workBook.Close(false);
                    }
                });
            });
        }
    }
}
