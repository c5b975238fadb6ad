#define CODE_ANALYSIS

using System;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Events;
using GarbeNix.UI;
using GarbeNix.UI.Activities;
using GarbeNix.UI.Extensibility;
using GarbeNix.UI.Extensibility.Reporting;

namespace ActivityLogs
{
    // ReSharper disable RedundantAssignment
    // ReSharper disable RedundantCast
    // ReSharper disable ClassNeverInstantiated.Global
    // ReSharper disable EmptyNamespace
    // ReSharper disable EventNeverSubscribedTo.Global
    // ReSharper disable InconsistentNaming
    // ReSharper disable MemberCanBeInternal
    // ReSharper disable MemberCanBeProtected.Global
    // ReSharper disable UnusedMember.Global
    // ReSharper disable UnusedMemberInSuper.Global
    // ReSharper disable UnusedParameter.Local
    // ReSharper disable NotAccessedField.Local
    // ReSharper disable ArrangeThisQualifier
    // ReSharper disable CheckNamespace

    internal abstract class CancellableActivityBase : ActivityBase
    {
        /// <summary>
        /// Set from Cancel, read by the running work through the delegate; nothing here resets it.
        /// </summary>
        private bool _shouldCancel;

        /// <summary>
        /// Each instance gets a fresh random identifier.
        /// </summary>
        protected CancellableActivityBase(string title)
            : base(Guid.NewGuid(), title)
        {
        }

        public sealed override bool CanCancel
        {
            get { return true; }
        }

        /// <summary>
        /// Only raises a flag; the work stops only when it polls shouldCancel.
        /// </summary>
        protected override void CancelInternal()
        {
            _shouldCancel = true;
        }

        protected sealed override void RunProcessInternal()
        {
            // Passes a delegate rather than the value, so each call reads the current flag.
            RunProcessInternal(() => _shouldCancel);
        }

        /// <summary>
        /// Implementations should poll shouldCancel and return early once it yields true.
        /// </summary>
        protected abstract void RunProcessInternal(Func<bool> shouldCancel);
    }
}
