using System.Collections.Generic;
using System.Drawing;

namespace SSIS2008Provider.Parser
{
    /// <summary>
    /// Draws package diagrams from the parsed items (visited through SsisItem.Accept).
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
