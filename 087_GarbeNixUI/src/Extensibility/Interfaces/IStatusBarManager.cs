using System;
using System.Collections.Generic;
using GarbeNix.UI.Events.Global;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides a management interface for the application's status bar.
    /// </summary>
    public interface IStatusBarManager : IDisposable
    {
        /// <summary>
        /// Gets all message displayed to the user over time, ignoring prior history limit requirements.
        /// </summary>
        /// <value>The fulll message history.</value>
        IEnumerable<StatusBarElementMessage> MainMessageHistory { get; }
        /// <summary>
        /// Updates the status bar's main operation message area with the specified message.
        /// </summary>
        /// <param name="message">The message to display.</param>
        void ApplyMainMessage(StatusBarElementMessage message);
        /// <summary>
        /// Updates the status bar's contextual area with the specified message.
        /// </summary>
        /// <param name="message">The message to display.</param>
        void ApplySubElementMessage(StatusBarElementMessage message);
        /// <summary>
        /// Initializes the specified status bar label collection, removing previous collection items and disposing of removed items.
        /// </summary>
        /// <param name="pages">The collection of status bar labels to be managed.</param>
        void Initialize(IEnumerable<IStatusBarLabel> pages);
    }
}
