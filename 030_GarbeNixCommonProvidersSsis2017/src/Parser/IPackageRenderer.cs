/*
 * Contract for drawing a parsed SSIS package: per-element methods paint constraints, dataflow
 * paths, items and containers onto a Graphics surface, while Render produces a whole Image from a
 * list of items.
 */
namespace GarbeNix.Common.Providers.Ssis2017.Parser
{
    using System.Collections.Generic;
    using System.Drawing;

    public interface IPackageRenderer
    {
        void RenderPrecedenceConstraint(Graphics graphics, SsisPrecedenceConstraint precedenceConstraint);

        void RenderDataflowPath(Graphics graphics, SsisDataflowPath dataflowPath);

        void RenderItem(Graphics graphics, SsisItem item);

        void RenderContainer(Graphics graphics, SsisContainer container);

        Image Render(IList<SsisItem> items);
    }
}
