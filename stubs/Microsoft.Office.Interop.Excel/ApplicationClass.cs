// Stands in for Microsoft Excel's Application coclass (Microsoft.Office.Interop.Excel.ApplicationClass): this machine
// has no Excel and no COM. Compiled into GarbeNix.TaskFactory.Tasks140 beside its embedded Excel declarations, whose
// Application interface names this class as its CoClass, so `new Application()` makes it. It opens an existing file
// as a workbook that holds no connections or sheets; refresh does nothing and Save only marks the file written.
namespace Microsoft.Office.Interop.Excel
{
    using System;
    using System.Collections;
    using System.IO;
    using System.Linq;
    using System.Runtime.InteropServices;

    public class ApplicationClass : Application
    {
        private readonly StandInWorkbooks _workbooks = new StandInWorkbooks();

        public bool Visible { get; set; }
        public bool DisplayAlerts { get; set; }
        public bool IgnoreRemoteRequests { get; set; }
        public int Hwnd { get { return 0; } }
        public MultiThreadedCalculation MultiThreadedCalculation { get; } = new StandInCalculation();
        public Workbooks Workbooks { get { return _workbooks; } }
        public void Quit() { }

        private class StandInCalculation : MultiThreadedCalculation
        {
            public bool Enabled { get; set; }
        }

        private class StandInWorkbooks : Workbooks
        {
            public Workbook Open(string Filename, object UpdateLinks, object ReadOnly, object Format, object Password, object WriteResPassword, object IgnoreReadOnlyRecommended, object Origin, object Delimiter, object Editable, object Notify, object Converter, object AddToMru, object Local, object CorruptLoad)
            {
                if (!File.Exists(Filename))
                {
                    throw new COMException("Cannot find '" + Filename + "'.");
                }
                return new StandInWorkbook(Filename, ReadOnly is bool && (bool)ReadOnly);
            }

            public IEnumerator GetEnumerator() { return Enumerable.Empty<Workbook>().GetEnumerator(); }
        }

        private class StandInWorkbook : Workbook, Connections, Sheets
        {
            private readonly string _path;

            public StandInWorkbook(string path, bool readOnly)
            {
                _path = path;
                ReadOnly = readOnly;
            }

            public string Name { get { return Path.GetFileName(_path); } }
            public bool ReadOnly { get; }
            public string Comments { get; set; }
            public Connections Connections { get { return this; } }
            public Sheets Sheets { get { return this; } }
            public void RefreshAll() { }
            public void Save() { File.SetLastWriteTime(_path, DateTime.Now); }
            public void Close(object SaveChanges, object Filename, object RouteWorkbook) { }
            public IEnumerator GetEnumerator() { return Enumerable.Empty<object>().GetEnumerator(); }
        }
    }
}
