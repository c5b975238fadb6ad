namespace GarbeNix.Common.Providers.Ssis2012.Parser
{
    using System.Collections.Generic;
    using System.Drawing;

    /// <summary>
    /// Draws package diagrams from the parsed items (each item picks its method through SsisItem.Accept).
    /// </summary>
    public interface IPackageRenderer
    {
        void RenderPrecedenceConstraint(Graphics graphics, SsisPrecedenceConstraint precedenceConstraint);

        void RenderDataflowPath(Graphics graphics, SsisDataflowPath dataflowPath);

        void RenderItem(Graphics graphics, SsisItem item);

        void RenderContainer(Graphics graphics, SsisContainer container);

        Image Render(IList<SsisItem> items);
    }
}
