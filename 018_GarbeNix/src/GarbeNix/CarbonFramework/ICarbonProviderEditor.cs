using System;
using GarbeNix.Common.Options;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Represents a user interface for a provider editor.
    /// </summary>
    public interface ICarbonProviderEditor
    {
        /// <summary>
        /// Sets the available parameters for the editors to work with.
        /// </summary>
        /// <param name="editableParameters">The editable parameters.</param>
        void SetEditableParameters(IOptionGroup editableParameters);

        /// <summary>
        /// Tries to commit the options editor values asynchronously.
        /// </summary>
        /// <param name="onComplete">On complete.</param>
        void TryCommit(Action<bool> onComplete);
    }
}
