/*
 * Contract for a long-running activity that a runner starts with Run. While it works it raises
 * ProgressUpdated and StatusUpdated, exposes the latest status text and its nesting level, and
 * collects messages under a root node that callers extend through AddRootMessage.
 */
using System;
using System.Collections.Generic;
using GarbeNix.Common.Events;
using GarbeNix.Common.Messages;

namespace GarbeNix.UI.Activities
{
    public interface IActivity
    {
        event EventHandler<ProgressEventArgs> ProgressUpdated;

        event EventHandler<EventArgs> StatusUpdated;

        Guid ActivityId { get; }

        IDictionary<string, object> ActivityMetadata { get; }

        bool CanCancel { get; }

        string LastStatusMessage { get; }

        int LastStatusMessageLevel { get; }

        ActivityMessageNode RootMessageNode { get; }

        bool ShouldAutoClose { get; }

        bool ShowsProgress { get; }

        string Title { get; }

        ActivityMessageNode AddRootMessage(string message, StatusMessageType type);

        void Cancel();

        void Run();
    }
}
