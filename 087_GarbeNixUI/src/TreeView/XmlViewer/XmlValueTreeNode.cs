/*
 * A managed tree node for an XML value that holds only its text and keeps the ManagedTreeNode
 * rendering.
 */
using GarbeNix.UI.TreeView.Managed;

namespace GarbeNix.UI.TreeView.XmlViewer
{
    public class XmlValueTreeNode
        : ManagedTreeNode
    {
        #region Constructor

        public XmlValueTreeNode(string text) : base(text)
        {
        }

        #endregion
    }
}
