using System;
using System.Collections.Generic;
using System.Windows.Forms;
using GarbeNix.Common.Events;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Content hosted in a feature tab. The host disposes it through IDisposable.
    /// </summary>
    public interface IContentControl : IDisposable
    {
        Control Content { get; }
        Guid InstanceKey { get; }
        /// <summary>
        /// Load and save callbacks receive a string argument.
        /// </summary>
        Action<string> LoadAction { get; }
        /// <summary>
        /// Provides a read-only collection of all the ribbon pages, groups, and items to
        /// be added to the ribbon when the control is focused.
        /// </summary>
        /// <value>The ribbon pages collection.</value>
        IRibbonItemCollection<IRibbonPage> RibbonPages { get; }
        Action<string> SaveAction { get; }
        IEnumerable<ITaskPane> TaskPanes { get; }
        /// <summary>
        /// Returns whether initialization succeeded.
        /// </summary>
        bool Initialize(IWin32Window owner);
        event EventHandler<StatusMessageEventArgs> StatusUpdated;
    }
}
