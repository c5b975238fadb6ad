/*
 * Holds a data-flow task's contained items and annotation strings next to the task data kept by
 * SsisTaskItem.
 */
namespace App
{
    using Microsoft.SqlServer.Dts.Runtime;
    using GarbeNix.Common.Providers.Ssis2012.Parser;
    using System.Collections.Generic;

    internal class SsisDataFlowTask : SsisTaskItem
    {
        private IList<SsisItem> items;
        private IList<string> annotations;
        public SsisDataFlowTask(IList<SsisItem> owningList, object task, Application application)
            : base(owningList, task, application)
        {
            // Both lists start empty and can only be replaced inside this class, so callers fill
            // them through the getters.
            this.Items = new List<SsisItem>();
            this.Annotations = new List<string>();
        }

        public IList<SsisItem> Items
        {
            get { return this.items; }
            private set { this.items = value; }
        }

        public IList<string> Annotations
        {
            get { return this.annotations; }
            private set { this.annotations = value; }
        }
    }
}
