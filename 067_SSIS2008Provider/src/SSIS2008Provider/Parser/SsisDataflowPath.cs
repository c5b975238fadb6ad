using System;
using System.Collections.Generic;
using System.Drawing;

namespace SSIS2008Provider.Parser
{
    /// <summary>
    /// A path between two components of a data flow, identified by the path id.
    /// </summary>
    public sealed class SsisDataflowPath : SsisPath
    {
        public SsisDataflowPath(IList<SsisItem> owningList, int pathId, bool isErrorOutput)
            : base(owningList, null)
        {
            PathId = pathId;
            IsErrorOutput = isErrorOutput;
        }

        public int PathId { get; private set; }

        public bool IsErrorOutput { get; private set; }

        public override void Accept(IPackageRenderer packageRenderer, Graphics graphics)
        {
            if (packageRenderer == null)
                throw new ArgumentNullException("packageRenderer");

            packageRenderer.RenderDataflowPath(graphics, this);
        }
    }
}
