using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using GarbeNix.Common.Providers.Ssrs.Enums;

namespace GarbeNix.Common.Providers.Ssrs.Models
{
    /// <summary>
    /// A report server catalog item (report, data source, data set, folder) with its execution statistics from
    /// the ExecutionLog.
    /// </summary>
    public class ReportMetadata
    {
        public ReportMetadata()
        {
            ChildItems = new ObservableCollection<ReportMetadata>();
        }

        public string ReportId { get; set; }

        public string ReportName { get; set; }

        public string ReportPath { get; set; }

        public string ReportDescription { get; set; }

        public ReportServicesItemType ReportServicesItemType { get; set; }

        public string CreatedBy { get; set; }

        public DateTime CreatedDate { get; set; }

        public string ModifiedBy { get; set; }

        public DateTime ModifiedDate { get; set; }

        public IList<ReportMetadata> ChildItems { get; private set; }

        /// <summary>The folder that a move is relative to; items keep their path below it.</summary>
        public string RootFolderPath { get; set; }

        /// <summary>The name under which the item that depends on this one refers to it.</summary>
        public string ReferenceName { get; set; }

        public bool IsInteractive { get; set; }

        public int NumberOfTimesExecuted { get; set; }

        public double AverageRuntimeInMilliseconds { get; set; }

        public double AverageRuntimeInSeconds
        {
            get { return AverageRuntimeInMilliseconds / 1000; }
        }

        public DateTime StartDateTime { get; set; }

        public DateTime EndDateTime { get; set; }

        public double AverageDataRetrievalInMilliseconds { get; set; }

        public double AverageProcessingTimeInMilliseconds { get; set; }

        public double AverageRenderingTimeInMilliseconds { get; set; }

        public double NumberOfRows { get; set; }

        public double NumberOfBytes { get; set; }

        public long MaxMemoryUsage { get; set; }

        public ReportingExecutionStatus ReportingExecutionStatus { get; set; }

        /// <summary>
        /// The folder that holds the item ("/" for an item at the top).
        /// </summary>
        public string ExtractParentPath()
        {
            var path = ReportPath ?? string.Empty;
            int index = path.LastIndexOf('/');
            return index > 0 ? path.Substring(0, index) : "/";
        }

        /// <summary>
        /// The item's path below <see cref="RootFolderPath"/>; the whole path when the root is not part of it.
        /// </summary>
        public string ExtractRelativePath()
        {
            var path = ReportPath ?? string.Empty;
            if (string.IsNullOrEmpty(RootFolderPath) || RootFolderPath == "/")
            {
                return path;
            }

            int index = path.IndexOf(RootFolderPath, StringComparison.OrdinalIgnoreCase);
            return index >= 0 ? path.Substring(index + RootFolderPath.Length) : path;
        }


        public override string ToString()
        {
            return ReportName;
        }
    }
}
