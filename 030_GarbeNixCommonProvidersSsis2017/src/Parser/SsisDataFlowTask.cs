namespace GarbeNix.Common.Providers.Ssis2017.Parser
{
    using System.Collections.Generic;

    using Microsoft.SqlServer.Dts.Runtime;

    /// <summary>
    /// Represents the dataflow task in SSIS
    /// </summary>
    internal class SsisDataFlowTask : SsisTaskItem
    {
        /// <summary>
        /// Initializes a new instance of the SsisDataFlowTask class
        /// </summary>
        /// <param name="owningList">The list of items that owns this dataflow task</param>
        /// <param name="task">The task underneath this dataflow</param>
        /// <param name="application">The application this dataflow task resides in</param>
        public SsisDataFlowTask(IList<SsisItem> owningList, object task, Application application)
            : base(owningList, task, application)
        {
            // Items and Annotations start empty and are never reassigned, so callers must add to
            // these lists instead of replacing them.
            this.Items = new List<SsisItem>();
            this.Annotations = new List<string>();
        }

        /// <summary>
        /// Gets the child items of this dataflow
        /// </summary>
        public IList<SsisItem> Items { get; private set; }

        /// <summary>
        /// Gets any annotations on the dataflow
        /// </summary>
        public IList<string> Annotations { get; private set; }
    }
}
