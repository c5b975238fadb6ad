using System;
using System.Windows.Forms;
using GarbeNix.UI.PagedContainers;
using GarbeNix.UI.Events.Global;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// A tab hosting a feature instance.
    /// </summary>
    public interface IFeatureTab : ITabPage
    {
        event EventHandler<EventArgs> CloseRequested;
        IFeature Feature { get; }
        /// <summary>
        /// Gets the unique identifier associated with the application state for which the tab is associated.
        /// </summary>
        /// <value>The instance key.</value>
        Guid InstanceKey { get; }
        /// <summary>
        /// Routes a status message to the status bar for this tab.
        /// </summary>
        void ApplyStatusBarMessage(StatusBarElementMessage message);
        void Load();
        void RequestClose();
        void Save();
        void SaveAs();
        void SetModified(bool modified);
        void UpdateRibbonStatus();
    }
}
