/*
 * Defines an SSIS control-flow task that refreshes the Power Query connections and Power Pivot
 * sheets of one Excel workbook. Validation checks the license and requires a file path. Execution
 * turns the XML selection lists into name lists, clears both when RefreshAll is set (which makes
 * ExcelRefresher refresh everything), and runs the refresh, optionally under a timeout. Failures
 * are reported as SSIS errors and returned as a Failure result.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Serialization;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Guid("8cdd67b5-7355-4bc3-984c-d77fae19a00c")]
    [DtsTask(DisplayName = "TF Excel Power Refresh Task",
        Description = "Refreshes Excel Power Query and Power Pivot Components",
        TaskContact = "TF Excel Power Refresh Task;Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example",
        IconResource = Constants.IconFile,
        TaskType = Constants.TaskType,
        UITypeName = Constants.PropertyFileUiDescription)
    ]
    public class ExcelPowerRefreshTask : TaskBase
    {
        /// <summary>
        /// Captured by ExecuteTask; FireInformation depends on it being set.
        /// </summary>
        private IDTSComponentEvents _componentEvents;

        [TaskProperty]
        public string ExcelFilePath { get; set; }

        [TaskProperty]
        public bool RefreshAll { get; set; }

        /// <summary>
        /// XML of a serialized QueryListItem collection. Only the items marked selected are
        /// refreshed.
        /// </summary>
        [TaskProperty]
        public string PowerQueryConnectionsToRefresh { get; set; }

        [TaskProperty]
        public string PowerPivotSheetsToRefresh { get; set; }

        /// <summary>
        /// Timeout in seconds; 0 or a negative value means the refresh runs with no timeout.
        /// </summary>
        [TaskProperty]
        public int ExecutionTimeout { get; set; }

        /// <summary>
        /// Pause in seconds, used both after opening the workbook and again before saving it.
        /// </summary>
        [TaskProperty]
        public int RefreshWaitSeconds { get; set; } = 10;

        internal override DTSExecResult ValidateTask(Connections connections, VariableDispenser variableDispenser, IDTSComponentEvents componentEvents, IDTSLogging log)
        {
            // The license check runs before the path check.
            Licensing.CheckLicense("IsExcelPowerRefreshEnabled");
            if (string.IsNullOrEmpty(ExcelFilePath))
            {
                componentEvents.FireError(0, "Validate", "The path to excel is missing", string.Empty, 0);
                return DTSExecResult.Failure;
            }

            return DTSExecResult.Success;
        }

        public void FireInformation(string message)
        {
            var fire = false;
            _componentEvents.FireInformation(0, "Execute Task", message, string.Empty, 0, ref fire);
        }

        internal override DTSExecResult ExecuteTask(Connections connections, VariableDispenser variableDispenser, IDTSComponentEvents componentEvents, IDTSLogging log, object transaction)
        {
            var powerConnections = ConnectionsToRefresh(PowerQueryConnectionsToRefresh);
            var pivots = ConnectionsToRefresh(PowerPivotSheetsToRefresh);
            // Emptying both lists makes RunRefresh treat the call as "refresh everything", so
            // selections saved in the XML are ignored.
            if (RefreshAll)
            {
                powerConnections.Clear();
                pivots.Clear();
            }
            _componentEvents = componentEvents;
            try
            {
                var refresher = new ExcelRefresher(new ComponentEventsContainer(componentEvents, "Excel Power Refresh"));
                if (ExecutionTimeout > 0)
                    WaitFor.Run(new TimeSpan(0, 0, ExecutionTimeout), () => refresher.RefreshWorkbook(ExcelFilePath, powerConnections, pivots, RefreshWaitSeconds));
                else
                    refresher.RefreshWorkbook(ExcelFilePath, powerConnections, pivots, RefreshWaitSeconds);
                return DTSExecResult.Success;
            }
            catch (TimeoutException)
            {
                componentEvents.FireError(0, "ExecuteTask Failed", string.Format(CultureInfo.InvariantCulture, "A timeout of {0} seconds was reached and the refresh was aborted.", ExecutionTimeout), "", 0);
                return DTSExecResult.Failure;
            }
            catch (Exception ex)
            {
                // Any other exception is reported by its message only and becomes a Failure
                // result, not a thrown exception.
                componentEvents.FireError(0, "ExecuteTask Failed:", ex.Message, "", 0);
                return DTSExecResult.Failure;
            }
        }

        /// <summary>
        /// Turns the selection XML into the names of the selected items. Null or empty XML gives an
        /// empty list. The call sites sit outside ExecuteTask's try block, so a deserialization
        /// error propagates out of ExecuteTask.
        /// </summary>
        private List<string> ConnectionsToRefresh(string xml)
        {
            var list = new List<string>();
            if (string.IsNullOrEmpty(xml))
            {
                return list;
            }

            var serializer = new XmlSerializer(typeof(System.Collections.ObjectModel.ObservableCollection<QueryListItem>));

            using (TextReader reader = new StringReader(xml))
            {
                var obj = (System.Collections.ObjectModel.ObservableCollection<QueryListItem>)serializer.Deserialize(reader);
                list.AddRange(obj.Where(x => x.IsSelected).Select(item => item.Name));
            }
            return list;
        }
    }
}
