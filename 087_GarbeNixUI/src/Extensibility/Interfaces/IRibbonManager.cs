using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides methods to populate and manage the application ribbon.
    /// </summary>
    public interface IRibbonManager : IDisposable
    {
        /// <summary>
        /// Initializes the ribbon with the specified pages. Should only be called once. Disposes all controls in the ribbon.
        /// </summary>
        /// <param name="pages">The ribbon pages to add. Null or empty collections will be ignored.</param>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "It's acceptable since it's an IEnumerable.")]
        void Initialize(IEnumerable<IRibbonPage> pages);
        /// <summary>
        /// Updates the state of the file menu and other events relating to the ribbon.
        /// </summary>
        void UpdateState();
    }
}
