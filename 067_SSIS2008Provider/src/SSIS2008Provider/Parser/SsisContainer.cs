using System;
using System.Collections.Generic;
using System.Drawing;
using Microsoft.SqlServer.Dts.Runtime;

namespace SSIS2008Provider.Parser
{
    /// <summary>
    /// A container (sequence, loop) on the control flow; its children are drawn inside it.
    /// </summary>
    public class SsisContainer : SsisTaskItem
    {
        public SsisContainer(IList<SsisItem> owningList, Executable executable, Application application)
            : base(owningList, executable, application)
        {
            Children = new List<SsisItem>();
        }

        public IList<SsisItem> Children { get; private set; }

        public float HeaderHeight { get; set; }

        public bool IsExpanded { get; set; }

        public override void Accept(IPackageRenderer packageRenderer, Graphics graphics)
        {
            if (packageRenderer == null)
                throw new ArgumentNullException("packageRenderer");

            packageRenderer.RenderContainer(graphics, this);
        }
    }
}
