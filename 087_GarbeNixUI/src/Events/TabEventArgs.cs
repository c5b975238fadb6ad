using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// One tab page of a tab control.
    /// </summary>
    public class TabEventArgs<T> : EventArgs
    {
        public TabEventArgs(T tabPage)
        {
            this.TabPage = tabPage;
        }

        public T TabPage { get; private set; }
    }

    /// <summary>
    /// Raised before a tab page closes; setting Cancel keeps it open.
    /// </summary>
    public class TabClosingEventArgs<T> : CancelEventArgs
    {
        public TabClosingEventArgs(T tabPage)
        {
            this.TabPage = tabPage;
        }

        public T TabPage { get; private set; }
    }

    /// <summary>
    /// Several tab pages of a tab control.
    /// </summary>
    public class TabsEventArgs<T> : EventArgs
    {
        public TabsEventArgs(IList<T> tabPages)
        {
            this.TabPages = tabPages;
        }

        public IList<T> TabPages { get; private set; }
    }

    /// <summary>
    /// Raised before several tab pages close; setting Cancel keeps them all open.
    /// </summary>
    public class TabsClosingEventArgs<T> : CancelEventArgs
    {
        public TabsClosingEventArgs(IList<T> tabPages)
        {
            this.TabPages = tabPages;
        }

        public IList<T> TabPages { get; private set; }
    }
}
