using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Runtime;
using SSIS2008Provider.Parser;

namespace PackageCrypto
{
    /// <summary>
    /// A data flow task on the control flow that also holds the items (components and paths) and the
    /// annotations of its own diagram.
    /// </summary>
    internal class DataFlowDiagram : SsisTaskItem
    {
        public DataFlowDiagram(IList<SsisItem> owningList, object task, Application application)
            : base(owningList, task, application)
        {
            Items = new List<SsisItem>();
            Annotations = new List<string>();
        }

        public IList<SsisItem> Items { get; private set; }

        public IList<string> Annotations { get; private set; }
    }
}
