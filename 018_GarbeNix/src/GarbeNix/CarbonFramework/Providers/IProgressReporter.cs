using GarbeNix.Common.Events;
using GarbeNix.UI.Activities;

namespace GarbeNix.CarbonFramework.Providers
{
    /// <summary>
    /// Represents a reporter of progress within a Carbon provider action.
    /// This is used within dynamic object and converter classes for progress updates.
    /// Root carbon providers have implementations of this.
    /// </summary>
    public interface IProgressReporter
    {
        /// <summary>
        /// Gets the root message node from an activity.
        /// </summary>
        ActivityMessageNode RootMessageNode { get; }

        /// <summary>
        /// Called when progress is updated.
        /// </summary>
        /// <param name="percentComplete">The percent complete indicator; this should be between one and one hundred.</param>
        void OnProgressUpdated(int percentComplete);
    }
}
