/*
 * Holds one package layout record as settable properties, with no validation or change
 * notification.
 */
using System;

namespace GarbeNix.Common.Wrappers
{
    public class PackageLayout
    {
        public DateTime? CreatedOn { get; set; }
        public string DataFlowLayoutXml { get; set; }
        public DateTime? LastUpdatedOn { get; set; }
        public long LayoutId { get; set; }
        public string LayoutXml { get; set; }
        /// <summary>
        /// String here, unlike the long PackageId on PackageExecutionLog.
        /// </summary>
        public string PackageId { get; set; }
        public string PackageName { get; set; }
        public string TaskListXml { get; set; }
    }
}
