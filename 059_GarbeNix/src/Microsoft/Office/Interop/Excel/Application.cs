namespace Microsoft.Office.Interop.Excel
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Excel application. `new Application()` creates the CoClass; with no COM on this machine
    /// that is the managed ApplicationClass stand-in (stubs/Microsoft.Office.Interop.Excel).
    /// </summary>
    [ComImport, Guid("000208D5-0000-0000-C000-000000000046"), CoClass(typeof(ApplicationClass))]
    public interface Application
    {
        bool Visible { get; set; }
        bool DisplayAlerts { get; set; }
        bool IgnoreRemoteRequests { get; set; }
        int Hwnd { get; }
        MultiThreadedCalculation MultiThreadedCalculation { get; }
        Workbooks Workbooks { get; }
        void Quit();
    }
}
