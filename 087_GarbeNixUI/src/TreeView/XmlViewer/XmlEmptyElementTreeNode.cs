/*
 * A managed tree node that colors its label as XML when it is not selected, drawing names in dark
 * red, quoted values in black and delimiters in blue.
 */
using System;
using System.Drawing;
using GarbeNix.UI.TreeView.Managed;

namespace GarbeNix.UI.TreeView.XmlViewer
{
    public class XmlEmptyElementTreeNode
        : ManagedTreeNode
    {
        /// <summary>
        /// Style text appropriately for displaying XML.
        /// </summary>
        /// <param name="graphics">The current graphics object.</param>
        /// <param name="font">The base font.</param>
        /// <param name="left">The x position.</param>
        /// <param name="top">The y position.</param>
        public override void RenderText(Graphics graphics, Font font, float left, float top)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }

            if (Selected)
            {
                // A selected node uses the base rendering without coloring.
                base.RenderText(graphics, font, left, top);
            }
            else
            {
                string names;
                string values;
                string delimiters;
                // Line breaks are replaced with escape text before splitting, so the label draws
                // as a single line.
                ParseHelper.Parse(Text.Replace(Environment.NewLine, "\\\\r\\\\n"), out names, out values, out delimiters);

                // The three strings are the same length and hold spaces at each other's positions,
                // so drawing them at the same origin forms one label.
                graphics.DrawString(names, font, Brushes.DarkRed, left, top);
                graphics.DrawString(values, font, Brushes.Black, left, top);
                graphics.DrawString(delimiters, font, Brushes.Blue, left, top);
            }
        }

        #region Constructor

        public XmlEmptyElementTreeNode(string text) : base(text)
        {
        }

        #endregion
    }
}
