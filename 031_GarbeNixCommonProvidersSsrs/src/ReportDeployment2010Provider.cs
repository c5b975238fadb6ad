using GarbeNix.Common.Providers.Ssrs.EventArgs;
using GarbeNix.Common.Providers.Ssrs.Models;
using ItemReferenceObject = GarbeNix.Common.Providers.Ssrs.ReportServer2010WebService.ItemReferenceData;

namespace GarbeNix.Common.Providers.Ssrs {
	using System;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;
	using System.Globalization;
	using System.Net;
	using System.ServiceModel;
	using Enums;
	using Helpers;
	using ReportServer2010WebService;

	/// <summary>
	/// Class for moving and rewiring reports.
	/// </summary>
	public class ReportDeployment2010Provider {
		/// <summary>
		/// Raised when the move is completed.
		/// </summary>
		public event EventHandler<CopyReportingCompleteArgs> CopyReportingItemCompleted;

		/// <summary>
		/// Returns the <see cref="ReportServicesItemType"/> value corresponding to the value provided.
		/// </summary>
		/// <param name="value">Value of the ReportServicesItemType</param>
		/// <returns>Matching ReportServicesItemType value.</returns>
		public static ReportServicesItemType ParseEnum(string value) {
			// TryParse is case-sensitive here and also accepts numeric strings, including numbers
			// that match no named member.
			ReportServicesItemType itemType;
			// Returns true if the value parses to an enum
			if (Enum.TryParse(value, out itemType))
				return itemType;

			throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, "{0} is not a valid enum value.", value), "value");
		}
		
		/// <summary>
		/// Move reporting items from one server to another.
		/// </summary>
		/// <param name="reports">Report reports to move.</param>
		/// <param name="sourceServer">Source server</param>
		/// <param name="destinationServer">Target server</param>
		/// <param name="destinationPath">Path to place reports.</param>
		/// <param name="overwrite">If reports exist in destinationpath, overwrite?</param>
		/// <param name="userState">The userstate of the calling object</param>
		public void MoveReportingItems(ReportMetadata reports, Webserver sourceServer, Webserver destinationServer, string destinationPath, bool overwrite, object userState) {
			// Wraps one report so the single and batch forms share one code path.
			var reportWrappers = new List<ReportMetadata> { reports };
			MoveReportingItems(reportWrappers, sourceServer, destinationServer, destinationPath, overwrite, userState);
		}

		/// <summary>
		/// Move reporting items from one server to another.
		/// </summary>
		/// <param name="reports">Report reports to move.</param>
		/// <param name="sourceServer">Source server</param>
		/// <param name="destinationServer">Target server</param>
		/// <param name="destinationPath">Path to place reports.</param>
		/// <param name="overwrite">If reports exist in destinationpath, overwrite?</param>
		/// <param name="userState">The userstate of the calling object</param>
		public void MoveReportingItems(IList<ReportMetadata> reports, Webserver sourceServer, Webserver destinationServer, string destinationPath, bool overwrite, object userState) {
			if (reports == null)
				throw new ArgumentNullException("reports");
			if (sourceServer == null)
				throw new ArgumentNullException("sourceServer");
			if (destinationServer == null)
				throw new ArgumentNullException("destinationServer");


			var eventArgs = new CopyReportingCompleteArgs { UserState = userState };

			// Only argument, format and web exceptions become error details on the event; any
			// other exception escapes and the completion event is not raised.
			try {
				IList<ReportWrapper> reportDefinitions;

				// Read the report definitions out from the source server
				using (var sourceClient = HttpClientFactory.CreateNewClient(sourceServer.WebserverUri)) {
					reportDefinitions = GetReports(sourceClient, reports);
				}

				// Push the reports to the destination server
				using (var destinationClient = HttpClientFactory.CreateNewClient(destinationServer.WebserverUri)) {
					var moveResults = MigrateReportDefinitions(destinationClient, reportDefinitions, destinationPath, overwrite);
					// Existing items don't raise an error here; the caller learns of them through
					// IsOverwriteRequested and can retry with overwrite set to true.
					if (moveResults.ItemExistsExeption) {
						eventArgs.IsOverwriteRequested = true;
					}
				}
			}
			catch (ArgumentNullException nullEx) {
				eventArgs.IsErrorPresent = true;
				eventArgs.ExceptionMessage = nullEx.Message;
				eventArgs.ErrorMessage = nullEx.Message;
			}
			catch (ArgumentException argEx) {
				eventArgs.IsErrorPresent = true;
				eventArgs.ExceptionMessage = argEx.Message;
				eventArgs.ErrorMessage = argEx.Message;
			}
			catch (FormatException formatEx) {
				eventArgs.IsErrorPresent = true;
				eventArgs.ExceptionMessage = formatEx.Message;
				eventArgs.ErrorMessage = formatEx.Message;
			}
			catch (WebException webEx) {
				eventArgs.IsErrorPresent = true;
				eventArgs.ExceptionMessage = webEx.Message;
				eventArgs.ErrorMessage = webEx.Message;
			}

			// The event is raised on success and on handled errors alike, with the caller's
			// userState passed back for matching.
			if (CopyReportingItemCompleted != null) {
				CopyReportingItemCompleted(this, eventArgs);
			}
		}

		/// <summary>
		/// Retrive a list of report dependencies.
		/// </summary>
		/// <param name="client">Connection client</param>
		/// <param name="path">Path to item.</param>
		/// <param name="type">Specify the type dependency.</param>
		/// <returns>List of item references.</returns>
		internal static List<ItemReferenceObject> GetListOfDirectDependencies(ReportingService2010SoapClient client, string path, ReportServicesItemType type) {
			var referenceDependencies = new List<ItemReferenceObject>();

			// A blank path returns an empty list without calling the server.
			if (string.IsNullOrWhiteSpace(path)) { return referenceDependencies; }

			// Reports collect both data source and shared dataset references, datasets only data
			// source references; any other type gives an empty list.
			switch (type) {
				case ReportServicesItemType.Report:
					ItemReferenceObject[] dsResults;
					client.GetItemReferences(null, path, ReportServicesItemType.DataSource.ToString(), out dsResults);
					referenceDependencies.AddRange(dsResults);
					// Get all the Shared Datasets that the report references
					client.GetItemReferences(null, path, ReportServicesItemType.DataSet.ToString(), out dsResults);
					referenceDependencies.AddRange(dsResults);
					break;
				case ReportServicesItemType.DataSet:
					// Get all the Data Sources that the Datasets references
					client.GetItemReferences(null, path, ReportServicesItemType.DataSource.ToString(), out dsResults);
					referenceDependencies.AddRange(dsResults);
					break;
			}


			return referenceDependencies;
		}

		/// <summary>
		/// Get the entire item definition.
		/// </summary>
		/// <param name="sourceClient">Client being worked on.</param>
		/// <param name="report">Report definiton.</param>
		/// <returns>Report list</returns>
		private static IEnumerable<ReportWrapper> GetItemDefinition(ReportingService2010SoapClient sourceClient, ReportMetadata report) {
			var resultReports = new List<ReportWrapper>();
			var reportWrapper = new ReportWrapper() { ReportInfo = report };
			byte[] data;
			sourceClient.GetItemDefinition(null, report.ReportPath, out data);

			reportWrapper.ReportDefinition = data;
			resultReports.Add(reportWrapper);

			// Recursion puts each parent ahead of its children, depth first. For a report with
			// children A and B, where A has child A1, the order is report, A, A1, B, and items are
			// created on the destination in that order.
			foreach (var childReport in report.ChildItems) {
				var childDefinition = GetItemDefinition(sourceClient, childReport);
				resultReports.AddRange(childDefinition);
			}

			return resultReports;
		}

		/// <summary>
		/// Retrieve the actual report definitions for the given reports from the source
		/// server.
		/// </summary>
		/// <param name="sourceClient">Client to source server.</param>
		/// <param name="reports">List of report definitions.</param>
		/// <returns>Report items.</returns>
		private static IList<ReportWrapper> GetReports(ReportingService2010SoapClient sourceClient, IList<ReportMetadata> reports) {
			// Capacity is just a hint; child items can make the list grow past reports.Count.
			var reportObjects = new List<ReportWrapper>(reports.Count);
			foreach (var report in reports) {
				// A blank path on any top-level report stops the whole batch before anything is
				// written, since reading finishes before the destination client is opened. Child
				// paths are not checked here.
				if (string.IsNullOrWhiteSpace(report.ReportPath)) {
					throw new ArgumentNullException("reports");
				}
				reportObjects.AddRange(GetItemDefinition(sourceClient, report));
			}
			return reportObjects;
		}

		/// <summary>
		/// Deploy the reports to a destination server.
		/// </summary>
		/// <param name="destinationClient">The destination server service client.</param>
		/// <param name="reports">Report items to be moved.</param>
		/// <param name="destinationPath">Destination path.</param>
		/// <param name="overwrite">A boolean value indicating whether the report can be overwritten.</param>
		[SuppressMessage("Microsoft.Globalization", "CA1307:SpecifyStringComparison", MessageId = "System.String.Contains(System.String)")]
		private static MigrateReportResults MigrateReportDefinitions(ReportingService2010SoapClient destinationClient, IEnumerable<ReportWrapper> reports, string destinationPath, bool overwrite) {
			var moveResults = new MigrateReportResults();
			foreach (var item in reports) {
				try {
					Warning[] warnings;
					CatalogItem ci;
					switch (item.ReportInfo.ReportServicesItemType) {
						case ReportServicesItemType.Report:
							// Every item goes into the one destinationPath folder under its own
							// ReportName with no properties, so the source folder layout is
							// flattened.
							destinationClient.CreateCatalogItem(null, "Report", item.ReportInfo.ReportName, destinationPath, overwrite, item.ReportDefinition, new Property[0] { }, out ci, out warnings);
							break;
						case ReportServicesItemType.DataSet:
							destinationClient.CreateCatalogItem(null, "DataSet", item.ReportInfo.ReportName, destinationPath, overwrite, item.ReportDefinition, new Property[0] { }, out ci, out warnings);
							break;
						case ReportServicesItemType.SharedDataSet:
							destinationClient.CreateCatalogItem(null, "SharedDataSet", item.ReportInfo.ReportName, destinationPath, overwrite, item.ReportDefinition, new Property[0] { }, out ci, out warnings);
							break;
						// Data sources, KPIs and any other type are read from the source but never
						// created on the destination.
						case ReportServicesItemType.DataSource:
						case ReportServicesItemType.Kpi:
						default:
							break;
					}
				}
				catch (Exception ex) {
					// Detection goes by message text, not exception type, so any failure whose
					// message names ItemAlreadyExistsException counts as a conflict. The item is
					// skipped, the loop goes on with the rest, and only the flag records it; every
					// other exception is rethrown and stops the remaining items.
					if (!string.IsNullOrWhiteSpace(ex.Message) && ex.Message.ToUpperInvariant().Contains("ITEMALREADYEXISTSEXCEPTION")) {
						moveResults.ItemExistsExeption = true;
						continue;
					}
					throw;
				}
			}
			return moveResults;
		}

		/// <summary>
		/// Used as the return from the rewire method.
		/// </summary>
		private struct MigrateReportResults {
			/// <summary>
			/// Was an item exist exception thrown in the move of the reports.
			/// </summary>
			internal bool ItemExistsExeption { get; set; }
		}

		[SuppressMessage("Microsoft.Design", "CA1034:NestedTypesShouldNotBeVisible")]
		private struct ReportWrapper {
			internal ReportMetadata ReportInfo { get; set; }
			internal byte[] ReportDefinition { get; set; }
		}
	}
}
