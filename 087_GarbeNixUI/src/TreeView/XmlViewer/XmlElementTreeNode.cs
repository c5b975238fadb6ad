/*
 * A tree node that draws its text with the XML coloring of XmlEmptyElementTreeNode and also keeps
 * the element name it was given.
 */
namespace GarbeNix.UI.TreeView.XmlViewer
{
    public class XmlElementTreeNode
        : XmlEmptyElementTreeNode
    {
        #region Properties

        public string ElementName { get; private set; }

        #endregion

        #region Constructor

        public XmlElementTreeNode(string text, string elementName) : base(text)
        {
            ElementName = elementName;
        }

        #endregion
    }
}
