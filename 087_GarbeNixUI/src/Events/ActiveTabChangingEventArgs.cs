using GarbeNix.UI.Wizard;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// Raised before the selected chunky tab changes; setting Allow to false keeps the current tab.
    /// </summary>
    public class ActiveTabChangingEventArgs : ChangingEventArgs
    {
        public ActiveTabChangingEventArgs(ChunkyTab currentTab, ChunkyTab newTab)
        {
            this.CurrentTab = currentTab;
            this.NewTab = newTab;
        }

        public ChunkyTab CurrentTab { get; private set; }
        public ChunkyTab NewTab { get; private set; }
    }
}
