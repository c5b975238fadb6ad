/*
 * Reads report-execution statistics from the ExecutionLog2 view on the server described by the
 * connection message given at construction. Each public method opens its own context or connection
 * per call and fills a list before that connection is disposed. The most-active-users and
 * slowest-reports queries are built with LINQ over an entity context, while the
 * most-frequent-reports query is hand-written SQL. Report names are cut from report paths by
 * GetNameFromPath, and raw status strings are mapped to enum values by
 * ParseReportingExecutionStatus.
 */
namespace GarbeNix.Common.Providers.Ssrs
{
    using Context;
    using Enums;
    using Helpers;
    using Interfaces;
    using Messages;
    using Models;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Objects;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Threading;

    /// <summary>
    /// SqlServerReportServer2010 Class.
    /// </summary>
    public class SqlServerReportServer2010 : ISqlServerReportServer
    {
        /// <summary>
        /// Connection settings for every query; when null, each public method returns an empty
        /// sequence instead of connecting.
        /// </summary>
        private readonly ConnectToServerMessage _connectToServerMessage;

        /// <summary>
        /// Initializes a new instance of the <see cref="SqlServerReportServer2010"/> class.
        /// </summary>
        /// <param name="connectToServerMessage">Connection Info</param>
        public SqlServerReportServer2010(ConnectToServerMessage connectToServerMessage)
        {
            this._connectToServerMessage = connectToServerMessage;
        }

        /// <summary>
        /// Lists the most active users.
        /// </summary>
		/// <param name="count">The top count to return.</param>
		/// <param name="token">The cancellation token to abort the command.</param>
		/// <returns>Enumerable collection of most active user.</returns>
        public IEnumerable<ReportUser> ListMostActiveUsers(int count, CancellationToken token)
        {
            if (_connectToServerMessage == null)
            {
                return Enumerable.Empty<ReportUser>();
            }

            // ToList runs the query before the context is disposed; returning the deferred query
            // would fail once the using block ends. Rows are grouped by UserName and counted, then
            // the database sorts by that count descending and keeps the first count groups.
            using (var context = new ReportServerDb(EntityConnectionStringHelper.GetEntityConnectionString(_connectToServerMessage)))
            {
				// Cancel check required before I/O.
				token.ThrowIfCancellationRequested();

				// Sorting by Executions over the Users. Then filter by the limit.
                return context.ExecutionLog2.GroupBy(user => user.UserName).Select(g => new ReportUser { UserName = g.Key, NumberOfReportsExecuted = g.Count() })
                    .OrderByDescending(x => x.NumberOfReportsExecuted).Take(count).ToList();
            }
        }
        
        /// <summary>
        /// Limits the most frequent reports.
        /// </summary>
        /// <param name="count">The count.</param>
		/// <param name="token">The cancellation token to abort the command.</param>
		/// <returns>Enumerable collection of the most frequent reports.</returns>
        public IEnumerable<ReportMetadata> ListMostFrequentReports(int count, CancellationToken token)
        {
            if (_connectToServerMessage == null)
            {
                return Enumerable.Empty<ReportMetadata>();
            }

            // A plain SQL connection string is used here because the query below is raw T-SQL run
            // through SqlCommand rather than through the entity context.
            using (var connection = new SqlConnection(EntityConnectionStringHelper.GetSqlConnectionString(_connectToServerMessage)))
            {
                using (var command = connection.CreateCommand())
                {
                    // The inner query groups by both ReportPath and RequestType, so one report can
                    // yield two rows, for example one interactive and one subscription. Values are
                    // cast to float before AVG so averages keep fractions, and a NULL run time or
                    // a missing memory figure in the AdditionalInfo XML counts as 0.
                    // LastExecutionStatus is the status of the row with the latest TimeEnd for
                    // that path, whatever its request type.
                    const string query = @"
SET NOCOUNT ON

SELECT TOP(@TopCount) e.[ReportPath], e.[RequestType], e.[AverageRuntimeInMilliseconds], e.[AvgDataRetrievalTime], e.[AvgTimeProcessing], e.[AvgTimeRendering], e.[NumberOfExecutions], e.[AvgBytes], e.[AvgRows], e.[AvgProcessingMemUsageKB], 
(SELECT TOP(1) e3.[Status] FROM [ExecutionLog2] e3 WHERE e.[ReportPath] = e3.[ReportPath] ORDER BY e3.[TimeEnd] DESC) AS [LastExecutionStatus]
FROM (
    SELECT e3.[ReportPath] AS [ReportPath],
        e3.[RequestType],
        AVG(cast(ISNULL(DATEDIFF(millisecond, e3.[TimeStart], e3.[TimeEnd]), 0) AS float)) AS [AverageRuntimeInMilliseconds],
        AVG(cast(e3.[TimeDataRetrieval] AS float)) AS [AvgDataRetrievalTime],
        AVG(cast(e3.[TimeProcessing] AS float)) AS [AvgTimeProcessing],
        AVG(cast(e3.[TimeRendering] AS float)) AS [AvgTimeRendering],
        COUNT(e3.[ReportPath]) AS [NumberOfExecutions],
        AVG(cast(e3.[ByteCount] AS float)) AS [AvgBytes],
        AVG(cast(e3.[RowCount] AS float)) AS [AvgRows],
        AVG(ISNULL(e3.[AdditionalInfo].value('(/AdditionalInfo/EstimatedMemoryUsageKB/Processing)[1]', 'BIGINT'), 0)) AS [AvgProcessingMemUsageKB]
    FROM [ExecutionLog2] e3
    WHERE e3.[ReportPath] IS NOT NULL AND
        e3.[ReportPath] != ''
    GROUP BY e3.[ReportPath], e3.[RequestType]
) e
ORDER BY e.[NumberOfExecutions] DESC

SET NOCOUNT OFF";

                    command.CommandText = query;
                    // The command timeout reuses the connection timeout from the message, in
                    // seconds.
                    command.CommandTimeout = _connectToServerMessage.ConnectTimeoutInSeconds;
                    command.CommandType = CommandType.Text;

                    // TOP takes its limit from a typed parameter, so count is never formatted into
                    // the SQL text.
                    var param = command.Parameters.Add("@TopCount", SqlDbType.Int);
                    param.Value = count;

                    if (connection.State == ConnectionState.Closed)
                    {
                        connection.Open();
                    }

                    using (var reader = command.ExecuteReader())
                    {
                        var reportMetadata = new System.Collections.Generic.List<ReportMetadata>();
						// Cancellation is checked once per row; throwing drops the partial list,
						// so the caller gets either all rows or an exception.
						while (reader.Read())
                        {
							// Cancel check before I/O.
							token.ThrowIfCancellationRequested();

							// Ordinals follow the SELECT column order. COUNT yields an int, and
							// AVG over BIGINT yields a bigint, hence GetInt32 and GetInt64.
							// IsInteractive is true only when RequestType equals INTERACTIVE,
							// ignoring case.
							var item = new ReportMetadata
                            {
                                ReportPath = reader.GetString(0),
                                IsInteractive = string.Compare(reader.GetString(1), "INTERACTIVE", StringComparison.OrdinalIgnoreCase) == 0,
                                AverageRuntimeInMilliseconds = reader.GetDouble(2),
                                AverageDataRetrievalInMilliseconds = reader.GetDouble(3),
                                AverageProcessingTimeInMilliseconds = reader.GetDouble(4),
                                AverageRenderingTimeInMilliseconds = reader.GetDouble(5),
                                NumberOfTimesExecuted = reader.GetInt32(6),
                                NumberOfBytes = reader.GetDouble(7),
                                NumberOfRows = reader.GetDouble(8),
                                MaxMemoryUsage = reader.GetInt64(9),
                                ReportingExecutionStatus = ParseReportingExecutionStatus(reader.GetString(10)),
                            };

                            // For example, the path /Sales/Monthly yields the name Monthly.
                            item.ReportName = GetNameFromPath(item.ReportPath);
                            reportMetadata.Add(item);
                        }

                        return reportMetadata;
                    }
                }
            }
        }

        /// <summary>
        /// List the Top # slowest reports.
        /// </summary>
        /// <param name="count">The report count.</param>
        /// <param name="token">The cancellation token to abort the command.</param>
        /// <returns>Enumerable collection of the slowest reports.</returns>
        public IEnumerable<ReportMetadata> ListSlowestReports(int count, CancellationToken token)
        {
            if (_connectToServerMessage == null)
            {
                return Enumerable.Empty<ReportMetadata>();
            }

            using (var context = new ReportServerDb(EntityConnectionStringHelper.GetEntityConnectionString(_connectToServerMessage)))
            {
				// Cancel check before I/O
				token.ThrowIfCancellationRequested();

				// Unlike the SQL query above, grouping is by ReportPath only, and a null
				// DiffMilliseconds result counts as 0. Sorting and Take run in the database; the
				// resulting ReportMetadata items carry only the path and the average run time.
				var reports = context.ExecutionLog2.GroupBy(report => report.ReportPath)
                    .Select(grouped => new
                    {
                        ReportPath = grouped.Key,
                        AverageRuntimeInMilliseconds = grouped
                                .Average(g => EntityFunctions.DiffMilliseconds(g.TimeStart, g.TimeEnd) ?? 0)
                    }).OrderByDescending(x => x.AverageRuntimeInMilliseconds)
                    .Take(count)
										.Select(x => new ReportMetadata
										{
											ReportPath = x.ReportPath,
											AverageRuntimeInMilliseconds = x.AverageRuntimeInMilliseconds
										}).ToList();

                // Populate the report names
                reports.ForEach(x => x.ReportName = GetNameFromPath(x.ReportPath));
                // Names are filled in memory because LINQ to Entities cannot translate a call to a
                // custom method like GetNameFromPath into SQL.
                return reports;
            }
        }

        /// <summary>
		/// Gets the name of the report from path.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <returns>Report name.</returns>
		private static string GetNameFromPath(string path)
        {
            // A null or empty path gives a null name rather than an empty string.
            if (string.IsNullOrEmpty(path))
            {
                return null;
            }

            var lastIndex = path.LastIndexOf('/');
            // The second test always holds when a slash is found, so a path ending in a slash,
            // such as /Folder/, yields an empty name, and a path with no slash is returned whole.
            if (lastIndex >= 0 && lastIndex + 1 <= path.Length)
            {
                return path.Substring(lastIndex + 1);
            }

            return path;
        }

        /// <summary>
        /// Parses the reporting execution status.
        /// </summary>
        /// <param name="status">The status.</param>
        /// <returns>Reporting execution status.</returns>
        private static ReportingExecutionStatus ParseReportingExecutionStatus(string status)
        {
            // A null, empty or whitespace-only status, such as a missing one, maps to Unknown
            // rather than Error.
            if (string.IsNullOrWhiteSpace(status))
            {
                return ReportingExecutionStatus.Unknown;
            }

            // Upper-casing makes the match case-insensitive, so rsSuccess becomes RSSUCCESS and
            // maps to Success.
            status = status.ToUpperInvariant();
            switch (status)
            {
                case "RSSUCCESS":
                    return ReportingExecutionStatus.Success;
                case "RSRENDERINGABORTED":
                case "RSPROCESSINGABORTED":
                    return ReportingExecutionStatus.Aborted;
                // Any other non-blank status, including codes not listed here, is treated as an
                // error.
                default:
                    return ReportingExecutionStatus.Error;
            }
        }
    }
}
