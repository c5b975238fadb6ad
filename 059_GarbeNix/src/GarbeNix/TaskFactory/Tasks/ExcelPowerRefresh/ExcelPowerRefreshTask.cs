/*
 * Implements an SSIS task that refreshes an Excel workbook. Validation only requires a workbook
 * path. Execution turns the stored XML selections into lists of connection names and sheet names.
 * It passes those lists to an ExcelRefresher, with a time limit when ExecutionTimeout is positive
 * and without one otherwise. Any exception is reported as an SSIS error and turned into a Failure
 * result instead of propagating.
 */
#region using

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Serialization;

using Microsoft.SqlServer.Dts.Runtime;

#endregion

namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
	[EditorBrowsable(EditorBrowsableState.Never)]
    [Guid("8CDD67B5-7355-4BC3-984C-D77FAE19A00C")]
	[DtsTask(
		DisplayName = "TF Excel Power Refresh Task", 
		Description = "Refreshes Excel Power Query and Power Pivot Components", 
		TaskContact = "TF Excel Power Refresh Task;Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example", 
		IconResource = Constants.IconFile, 
		TaskType = Constants.TaskType,
		UITypeName = Constants.PropertyFileUiDescription)]
	public class ExcelPowerRefreshTask : TaskBase
	{
	    /// <summary>
	    /// Stored by ExecuteTask; FireInformation relies on it being set, so it works only after
	    /// execution has started.
	    /// </summary>
	    private IDTSComponentEvents _componentEvents;

		#region Properties

		[TaskProperty]
		public string ExcelFilePath { get; set; }

		[TaskProperty]
		public bool RefreshAll { get; set; }

		/// <summary>
		/// Holds an XML-serialized list of QueryListItem objects; only the entries marked as
		/// selected are refreshed.
		/// </summary>
		[TaskProperty]
		public string PowerQueryConnectionsToRefresh { get; set; }

		[TaskProperty]
		public string PowerPivotSheetsToRefresh { get; set; }

        /// <summary>
        /// Seconds to wait after the workbook opens, before any refresh work; defaults to 10.
        /// </summary>
        [TaskProperty]
        public int RefreshWaitSeconds { get; set; } = 10;

		/// <summary>
		/// A value of 0 or less disables the time limit.
		/// </summary>
		[TaskProperty]
		public int ExecutionTimeout { get; set; }

		#endregion

		#region Task Impl

		internal override DTSExecResult ValidateTask(Connections connections, VariableDispenser variableDispenser, IDTSComponentEvents componentEvents, IDTSLogging log)
		{
            // The license check runs before the path check on every validation.
            Licensing.CheckLicense("IsExcelPowerRefreshEnabled");

			// Checks only that the path is non-empty, not that the file exists.
			if (string.IsNullOrEmpty(ExcelFilePath))
			{
				componentEvents.FireError(
					0,
					"Validate",
					"The path to excel is missing",
					string.Empty,
					0);

				return DTSExecResult.Failure;
			}

			return DTSExecResult.Success;
		}

		public void FireInformation(string message)
		{
			var result = false;

			_componentEvents.FireInformation(0, "Execute Task", message, string.Empty, 0, ref result);
		}

		internal override DTSExecResult ExecuteTask(
			Connections connections, 
			VariableDispenser variableDispenser, 
			IDTSComponentEvents componentEvents, 
			IDTSLogging log, 
			object transaction)
		{
			var powerQueryConnectionNames = ConnectionsToRefresh(PowerQueryConnectionsToRefresh);
			var pivotNames = ConnectionsToRefresh(PowerPivotSheetsToRefresh);

			// RefreshAll empties both lists, so the refresher receives no specific connection or
			// sheet names.
			if (RefreshAll)
			{
				powerQueryConnectionNames.Clear();
				pivotNames.Clear();
			}

			_componentEvents = componentEvents;

            try
            {
                var refresher = new ExcelRefresher(new ComponentEventsContainer(componentEvents, "Excel Power Refresh"));
                
                // With a timeout, the refresh runs through WaitFor.Run for that many seconds;
                // without one it runs directly on this thread.
                if (ExecutionTimeout > 0)
                {
                    WaitFor.Run(
                        TimeSpan.FromSeconds(ExecutionTimeout),
                        () => refresher.RefreshWorkbook(
                            ExcelFilePath,
                            powerQueryConnectionNames,
                            pivotNames,
                            RefreshWaitSeconds));
                }
                else
                {
                    refresher.RefreshWorkbook(
                            ExcelFilePath,
                            powerQueryConnectionNames,
                            pivotNames,
                            RefreshWaitSeconds);
                }
				return DTSExecResult.Success;
            }
            catch (TimeoutException)
            {
                // A timeout is reported with the configured limit. For example, ExecutionTimeout
                // 300 gives "A timeout of 300 seconds was reached...".
                componentEvents.FireError(
                    0, 
                    "ExecuteTask Failed",
					string.Format(CultureInfo.InvariantCulture, "A timeout of {0} seconds was reached and the refresh was aborted.", ExecutionTimeout),
                    string.Empty,
                    0);

                return DTSExecResult.Failure;
            }
            catch (Exception exception)
            {
                componentEvents.FireError(0, "ExecuteTask Failed:", exception.Message, string.Empty, 0);

                return DTSExecResult.Failure;
            }
		}

		/// <summary>
		/// Null or empty XML gives an empty list. Otherwise the XML is deserialized and the names
		/// of the selected items are returned, in document order.
		/// </summary>
		private List<string> ConnectionsToRefresh(string xml)
		{
			var results = new List<string>();
			if (string.IsNullOrEmpty(xml))
			{
				return results;
			}

			var deserializer = new XmlSerializer(typeof(ObservableCollection<QueryListItem>));
			using (var reader = new StringReader(xml))
			{
				var items = (ObservableCollection<QueryListItem>)deserializer.Deserialize(reader);
				results.AddRange(items.Where(x => x.IsSelected).Select(item => item.Name));
			}
			return results;
		}

		#endregion
	}
}
