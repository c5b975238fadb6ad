using System;
using System.Drawing;
using System.Windows.Forms;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides a basic interface for a task pane (which occupies one of the areas around the content host region depending on this interface implementation).
    /// </summary>
    public interface ITaskPane : IDisposable
    {
        /// <summary>
        /// Image and title shown for the pane.
        /// </summary>
        Image SmallImage { get; }
        Control TaskPaneControl { get; }
        string Title { get; }
    }
}
