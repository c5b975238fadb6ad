/*
 * A data-flow connection identified by its path ID and flagged when it comes from an error output;
 * drawing goes to the renderer's RenderDataflowPath.
 */
namespace GarbeNix.Common.Providers.Ssis2012.Parser
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Drawing.Drawing2D;

    public sealed class SsisDataflowPath : SsisPath
    {
        public SsisDataflowPath(IList<SsisItem> owningList,  int pathId, bool isErrorOutput)
            : base(owningList, null)
        {
            this.PathId = pathId;
            this.IsErrorOutput = isErrorOutput;
        }

        public int PathId
        {
            get;
            private set;
        }

        public bool IsErrorOutput
        {
            get;
            private set;
        }

        public override void Accept(IPackageRenderer packageRenderer, Graphics graphics)
        {
            if (packageRenderer == null)
                throw new ArgumentNullException("packageRenderer");
            
            packageRenderer.RenderDataflowPath(graphics, this);
        }
    }
}
