using System;

namespace GarbeNix.UI.Activities
{
    /// <summary>
    /// Represents an activity whose cancellation will be managed by a delegate.
    /// </summary>
    internal abstract class DelegateCancellableActivityBase : ActivityBase
    {
        /// <summary>Runs the process represented by this activity.</summary>
        /// <param name="shouldCancel">A function which returns a value indicating whether the activity should cancel itself.</param>
        protected abstract void RunProcessInternal(Func<bool> shouldCancel);

        /// <summary>
        /// Set by another thread and only polled by the running process, so cancellation is
        /// cooperative: the process must check the delegate and stop by itself.
        /// </summary>
        private bool _shouldCancel;

        /// <summary>Initializes a new activity with the given title, assigning it an automatically generated ID.</summary>
        /// <param name="title">The title describing the activity.</param>
        protected DelegateCancellableActivityBase(string title)
            : base(Guid.NewGuid(), title)
        {
        }

        /// <summary>Wraps <see cref="RunProcessInternal(Func{bool})"/> with a delegate that indicates whether this activity should be cancelled.</summary>
        protected sealed override void RunProcessInternal()
        {
            // The closure reads the field on every call, so a later CancelInternal is seen by a
            // running process.
            RunProcessInternal(() => _shouldCancel);
        }

        /// <summary>Cancels this activity.</summary>
        protected override void CancelInternal()
        {
            // Only sets the flag; nothing is interrupted, and the activity stops only when its
            // process next checks the delegate.
            _shouldCancel = true;
        }

        /// <summary>Gets a value indicating whether this activity can be cancelled.</summary>
        /// <value>
        /// <b>true</b> if this activity can be cancelled; otherwise, <b>false</b>.
        /// </value>
        public override sealed bool CanCancel
        {
            get { return true; }
        }
    }
}
