using System;
using System.Collections.Generic;
using GarbeNix.Common.Providers.Ssrs.Enums;

namespace GarbeNix.Common.Providers.Ssrs.Models
{
    /// <summary>
    /// One catalog item to copy from a source report server to a target: where it is, where it goes and the
    /// references (name to source path) that it holds.
    /// </summary>
    public class CatalogItemCopyInfo
    {
        public CatalogItemCopyInfo()
        {
            Dependencies = new Dictionary<string, string>();
        }

        public string Name { get; set; }

        public ReportServicesItemType ItemType { get; set; }

        public string SourceFullPath { get; set; }

        public string TargetFullPath { get; set; }

        /// <summary>The folder part of <see cref="TargetFullPath"/> (empty for an item at the top).</summary>
        public string TargetPath
        {
            get
            {
                var path = TargetFullPath ?? string.Empty;
                int index = path.LastIndexOf('/');
                return index > 0 ? path.Substring(0, index) : string.Empty;
            }
        }

        /// <summary>The item name part of <see cref="TargetFullPath"/>.</summary>
        public string TargetName
        {
            get
            {
                var path = TargetFullPath ?? string.Empty;
                return path.Substring(path.LastIndexOf('/') + 1);
            }
        }

        public bool CreatePath { get; set; }

        public bool OverwriteExisting { get; set; }

        /// <summary>Whether the item itself is to be copied (not only looked at).</summary>
        public bool CopyItem { get; set; }

        /// <summary>A connection string that replaces a data source's own on the target.</summary>
        public string ConnectionString { get; set; }

        /// <summary>Reference name to the source path of the referenced item.</summary>
        public IDictionary<string, string> Dependencies { get; private set; }

    }

    /// <summary>
    /// A message about one item of a copy: severity ("Information", "Warning", "Failure"), text and item.
    /// </summary>
    public class ReportItemWarning
    {
        public string Severity { get; set; }

        public string Message { get; set; }

        public string ObjectName { get; set; }

        public string ObjectType { get; set; }
    }

    /// <summary>
    /// An item on the target server that depends on items about to be copied over.
    /// </summary>
    public class ImpactedItem
    {
        public ImpactedItem()
        {
            RelatedItems = new List<CatalogItemCopyInfo>();
        }

        public string Name { get; set; }

        public string Path { get; set; }

        public ReportServicesItemType ItemType { get; set; }

        /// <summary>The copied items that this item depends on.</summary>
        public IList<CatalogItemCopyInfo> RelatedItems { get; private set; }
    }

    /// <summary>
    /// A user of the report server with the number of report executions (ExecutionLog).
    /// </summary>
    public class ReportUser
    {
        public string UserName { get; set; }

        public int NumberOfReportsExecuted { get; set; }
    }
}
