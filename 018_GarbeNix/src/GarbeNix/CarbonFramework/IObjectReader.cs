using System;
using GarbeNix.Common.Events;
using GarbeNix.UI.Activities;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Reads an object tree from a source and raises ProgressUpdated as it reads.
    /// </summary>
    public interface IObjectReader
    {
        /// <summary>
        /// The event called when progress is updated.
        /// </summary>
        event EventHandler<ProgressEventArgs> ProgressUpdated;

        /// <summary>
        /// Reads the whole tree.
        /// </summary>
        ICarbonObjectRoot ReadObjects();

        /// <summary>
        /// Reads the tree and reports activity messages under the given node.
        /// </summary>
        ICarbonObjectRoot ReadObjects(ActivityMessageNode rootMessageNode);
    }
}
