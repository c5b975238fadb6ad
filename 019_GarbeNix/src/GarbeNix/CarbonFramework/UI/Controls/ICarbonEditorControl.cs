using GarbeNix.Common.Options;
namespace GarbeNix.CarbonFramework.UI.Controls
{
    /// <summary>
    /// An editor for a provider entry's settings; callers set the entry, then commit
    /// asynchronously.
    /// </summary>
    public interface ICarbonEditorControl
    {
        #region Properties
        /// <summary>
        /// Gets the provider entry  associated with this control. This should persist to the settings store when the control is committed.
        /// </summary>
        /// <value>The entry.</value>
        ICarbonProviderEntry Entry { get; }

        /// <summary>
        /// Gets the name value pairs of the parameters currently in use for this editor control.
        /// </summary>
        /// <value>The parameters.</value>
        IOptionGroup Parameters { get; }

        #endregion Properties

        /// <summary>
        /// Sets the specified Carbon Provider Entry.
        /// This will call SetCarbonProviderEntry with a current option null
        /// </summary>
        /// <param name="entry">The entry.</param>
        void SetCarbonProviderEntry(ICarbonProviderEntry entry);

        /// <summary>
        /// Sets the specified entry.
        /// This is used when forcing an update to the UI
        /// </summary>
        /// <param name="entry">The entry.</param>
        /// <param name="currentParameters">The current parameters.</param>
        void SetCarbonProviderEntry(ICarbonProviderEntry entry, IOptionGroup currentParameters);

        /// <summary>
        /// Called when it is time to commit the provider. This will fire OnComplete when finished.
        /// </summary>
        /// <param name="onComplete">The on complete.</param>
        void TryCommit(System.Action<bool> onComplete);
    }
}
