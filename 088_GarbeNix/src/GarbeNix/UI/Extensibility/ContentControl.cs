using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Events;
using GarbeNix.UI.Extensibility.Interfaces;
using GarbeNix.UI.Extensibility.Reporting;
using Component = System.ComponentModel.Component;

namespace GarbeNix.UI.Extensibility
{
    /// <summary>
    /// Abstract type that implements <see cref="IContentControl"/> and will handle some common functionality such as creating instance keys, disposing including ribbon 
    /// pages, groups and buttons.
    /// </summary>
    /// <typeparam name="T">Describes the type of the actual control content. See <see cref="Content"/>.</typeparam>
    public abstract class ContentControl<T> : IContentControl
        where T : Control
    {
        private readonly IFeatureTab _host;
        private IRibbonItemCollection<IRibbonPage> _ribbonPages;
        private List<ITaskPane> _taskPanes;
        private T _content;

        /// <summary>
        /// Initializes a new type.
        /// </summary>
        /// <param name="host">Tells the <see cref="ContentControl{T}"/> what its owner, the feature tab, is so various actions can be taken on the tab at any time.</param>
        protected ContentControl(IFeatureTab host)
        {
            _host = host;
            // A fresh key per instance tells apart two panels of the same feature.
            InstanceKey = Guid.NewGuid();
        }

        /// <summary>
        /// Finalizer that disposes the instance.
        /// </summary>
        ~ContentControl()
        {
            // From the finalizer other managed objects may already be finalized, so nothing is
            // disposed when disposing is false.
            Dispose(false);
        }

        /// <summary>
        /// Signals the MainWindow that an instance of <see cref="IMessage"/> has been raised. This message will be displayed in the main windows status bar which is public.
        /// </summary>
        /// <remarks>
        /// Once the event is handled there should be no problem releasing the event handler from the subscriber.
        /// </remarks>
        public event EventHandler<StatusMessageEventArgs> StatusUpdated;

        /// <summary>
        /// Gets the action that loads the feature's content from the given value.
        /// </summary>
        public abstract Action<string> LoadAction { get; }

        /// <summary>
        /// Gets the action that saves the feature's content to the given value.
        /// </summary>
        public abstract Action<string> SaveAction { get; }

        /// <summary>
        /// Sets or gets the main instance of the features control, this is typically and commonly a user control.
        /// </summary>
        /// <remarks>
        /// <see cref="ContentControl{T}"/> does not dispose <see cref="Content"/>.
        /// </remarks>
        public T Content
        {
            get { return _content; }
            protected set { _content = value; }
        }

        /// <summary>
        /// Explicit interface call to the typed content.
        /// </summary>
        Control IContentControl.Content { get { return Content; } }

        /// <summary>
        /// Gets or sets a unique identifier for the instance of the feature.
        /// </summary>
        public Guid InstanceKey { get; private set; }

        /// <summary>
        /// Gets or sets an instance of <see cref="IRibbonPage"/>. These ribbon pages are added to the MainWindows ribbon when the feature tab is activated at which time they 
        /// are removed when the user deactivates the tab.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly",
            Justification = "Internal state is protected through creation based on set value")]
        public IRibbonItemCollection<IRibbonPage> RibbonPages
        {
            // Until pages are assigned, each read returns a new empty collection, so anything
            // added to it is not kept.
            get { return _ribbonPages ?? new RibbonItemCollection<IRibbonPage>(); }
            protected set { _ribbonPages = new RibbonItemCollection<IRibbonPage>(value); }
        }

        /// <summary>
        /// Gets or sets a collection of <see cref="ITaskPane"/> instances. These task panes are added to the MainWindows ribbon when the feature tab is activated at which 
        /// time they are removed when the user deactivates the tab.
        /// </summary>
        public IEnumerable<ITaskPane> TaskPanes
        {
            // Gives an empty sequence before any panes are assigned.
            get { return _taskPanes ?? Enumerable.Empty<ITaskPane>(); }
            // The sequence is copied into a new list, so later changes by the caller are not seen.
            // A null value throws ArgumentNullException.
            protected set { _taskPanes = new List<ITaskPane>(value); }
        }

        /// <summary>
        /// Gets the current <see cref="IFeatureTab"/> owner of the control.
        /// </summary>
        protected IFeatureTab Host { get { return _host; } }

        /// <summary>
        /// Initializes the feature with the given owner window.
        /// </summary>
        /// <param name="owner">The window that owns the feature.</param>
        /// <returns>True when the feature was initialized.</returns>
        public abstract bool Initialize(IWin32Window owner);

        /// <summary>
        /// Implements <see cref="IDisposable"/> which will dispose of the task panes, ribbon pages and the features main control.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // Everything has been released by Dispose(true), so the finalizer would have nothing
            // left to do.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// This method may be called by child implementing types to do actions of their own before calling the base class to dispose of its own resources.
        /// </summary>
        /// <param name="disposing">When the <see cref="Dispose()"/> method is called the boolean value is set to true, if however this method is called by the class 
        /// finalizer the boolean value is set to false.</param>
        /// <remarks>
        /// The base implementation disposes:
        /// <see cref="ITaskPane"/>
        /// <see cref="IRibbonPage"/>
        /// <see cref="Content"/>
        /// </remarks>
        protected virtual void Dispose(bool disposing)
        {
            // All cleanup here touches managed controls, so it runs only on the Dispose() path.
            if (disposing)
            {
                if (Content != null)
                {
                    // Disposing a WinForms control also disposes its child controls.
                    Content.Dispose();
                }

                TaskPanes.Each(x => x.Dispose());
                // Pages and groups are only walked. Only the items inside each group are disposed.
                RibbonPages.Each(page => page.Groups.Each(DisposeGroup));
            }
        }

        /// <summary>
        /// Gives child types a convenient way to raise this type's <see cref="StatusUpdated"/> event.
        /// </summary>
        /// <param name="message">The message that should be sent along with the event, which all handlers may consume.</param>
        protected void OnStatusUpdated(IStatusMessage message)
        {
            // The sender is this instance, so handlers can tell which panel reported the status.
            EventHandlerExtensions.Raise(StatusUpdated, this, new StatusMessageEventArgs(message));
        }

        /// <summary>
        /// Registers a usage checkpoint for the host feature.
        /// </summary>
        protected void RegisterCheckpoint(string checkpointKey)
        {
            // Usage is keyed by the host feature's UniqueId, so Host and Host.Feature must be set.
            // A panel built with a null host fails here.
            UsageReportManager.RegisterFeatureCheckpoint(Host.Feature.UniqueId, checkpointKey);
        }

        /// <summary>
        /// Registers extra usage information for the host feature.
        /// </summary>
        protected void RegisterExtraInformation(string typeKey, string value)
        {
            // This uses the same feature key as RegisterCheckpoint, so both kinds of entry are
            // recorded against one feature.
            UsageReportManager.RegisterFeatureExtraInformation(Host.Feature.UniqueId, typeKey, value);
        }

        #region Class Members

        // Used to dispose each type of ribbon item in the group
        private static void DisposeGroup(IRibbonPageGroup group)
        {
            group.Buttons.Each(x => x.Dispose());
            group.ToggleButtons.Each(x => x.Dispose());
            // For drop-downs only the contained items are disposed, not the drop-down button
            // itself.
            group.DropDownButtons.Each(btn => btn.Items.Each(x => x.Dispose()));
        }

        #endregion //Class Members
    }
}
