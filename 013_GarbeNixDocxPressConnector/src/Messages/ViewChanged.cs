/*
 * Message asking for the shown view to be replaced; it carries a factory, so the receiver creates
 * the control when it calls it, and null is rejected.
 */
using System;
using System.Windows.Controls;

namespace GarbeNix.DocxPressConnector.Messages
{
    public class ViewChanged
    {
        public ViewChanged(Func<UserControl> viewFactory)
        {
            if (viewFactory == null)
            {
                throw new ArgumentNullException("viewFactory");
            }

            this.ViewFactory = viewFactory;
        }

        public Func<UserControl> ViewFactory { get; private set; }
    }
}
