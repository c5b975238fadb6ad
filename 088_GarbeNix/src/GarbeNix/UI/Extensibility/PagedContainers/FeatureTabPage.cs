/*
 * A tab page that hosts one feature's content control and connects it to a ribbon manager and a
 * status-bar manager. The constructor checks its dependencies, has the feature create the hosted
 * control, wraps each task pane in a TaskPaneTabPage, and initialises both managers before adding
 * the content. Status from the hosted control, and from loading and saving here, all goes through
 * HostedControlStatusUpdated into the status bar's main message, tagged with the control's
 * InstanceKey. Load, Save and SaveAs show file dialogs built from the feature's supported file
 * types, and the hosted control does the actual reading and writing. Any failure is caught and
 * reported as an error status. Destroying the tab disposes the task panes, the hosted control and
 * both managers.
 */
namespace GarbeNix.UI.Extensibility.PagedContainers
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Drawing;
    using System.Globalization;
    using System.Linq;
    using System.Windows.Forms;
    using ActivityLogs;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Messages;
    using GarbeNix.UI.Dialog;
    using GarbeNix.UI.Extensibility.Interfaces;
    using GarbeNix.UI.Events.Global;
    using GarbeNix.UI.Helper;
    using GarbeNix.UI.PagedContainers;
    using TabPage = GarbeNix.UI.PagedContainers.TabPage;

    public class FeatureTabPage : TabPage, IFeatureTab
    {
        #region FIELDS

        private readonly IFeature _feature;
        /// <summary>
        /// Created by the feature in the constructor. Loading, saving, initialising and disposal
        /// are all delegated to it.
        /// </summary>
        private readonly IContentControl _hostedControl;
        private readonly IRibbonManager _ribbonManager;
        private readonly IStatusBarManager _statusBarManager;

        #endregion

        #region CONSTRUCTORS

        public FeatureTabPage(IFeature feature, IRibbonManager ribbonManager, IStartupContext context, IStatusBarManager statusBarManager)
        {
            // The context argument has no null check; it is passed straight to CreateControl.
            if (feature == null)
            {
                throw new ArgumentNullException("feature");
            }

            if (ribbonManager == null)
            {
                throw new ArgumentNullException("ribbonManager");
            }

            if (statusBarManager == null)
            {
                throw new ArgumentNullException("statusBarManager");
            }

            ///////////////////////////////////////////////////////
            // Set up fields
            _feature = feature;
            this._ribbonManager = ribbonManager;
            this._statusBarManager = statusBarManager;
            
            // FileBased decides whether Save and SaveAs open a file dialog or save directly with
            // no file name.
            FileBased = feature.IsSavable;

            Subtitle = feature.FullTitle();

            // Layout stays suspended while the images, task panes and content are set up, then
            // resumes with a forced layout at the end.
            SuspendLayout();
            ///////////////////////////////////////////////////////
            // Set up control
            VisualStylesBorder = true;
            // When the feature has no small image, the large image is scaled to 16 by 16 instead.
            Image = feature.SmallImage ?? feature.LargeImage.ScaleTo(new Size(16,16));
            BigImage = feature.LargeImage;

            _hostedControl = feature.CreateControl(this, context);

            // The task panes are wrapped once into a list here, so TaskPanePages holds only the
            // panes present at construction.
            TaskPanePages = new List<TaskPaneTabPage>(_hostedControl.TaskPanes.Select(x => new TaskPaneTabPage(x)));

            _ribbonManager.Initialize(_hostedControl.RibbonPages);
            _statusBarManager.Initialize(_feature.AdditionalStatusBarLabels);
            // The handler drops the sender and forwards only e.Status, so the control's own
            // updates reach the status bar by the same path as the load and save messages.
            _hostedControl.StatusUpdated += (s, e) => HostedControlStatusUpdated(e.Status);

            // A null Content leaves the page empty and StartFocus unset.
            if (_hostedControl.Content != null)
            {
                Controls.Add(_hostedControl.Content);
                _hostedControl.Content.Dock = DockStyle.Fill;
                StartFocus = _hostedControl.Content;
            }

            ResumeLayout(true);
            ///////////////////////////////////////////////////////
        }

        #endregion

        #region EVENTS

        /// <summary>
        /// Explicit interface event that forwards subscriptions to the base tab page's
        /// CloseRequested, so IFeatureTab callers attach to the same event.
        /// </summary>
        event EventHandler<EventArgs> IFeatureTab.CloseRequested
        {
            add
            {
                base.CloseRequested += value;
            }
            remove
            {
                base.CloseRequested -= value;
            }
        }

        #endregion

        #region PROPERTIES

        public IFeature Feature
        {
            get
            {
                return _feature;
            }
        }

        public Guid InstanceKey
        {
            get
            {
                // The null branch covers reads before the constructor assigns the hosted control.
                // Once construction succeeds the control is non-null, because the constructor
                // dereferences it.
                return _hostedControl == null ? Guid.Empty : _hostedControl.InstanceKey;
            }
        }

        public IRibbonManager RibbonManager
        {
            get
            {
                return _ribbonManager;
            }
        }

        public IStatusBarManager StatusBarManager
        {
            get
            {
                return _statusBarManager;
            }
        }

        public IEnumerable<TaskPaneTabPage> TaskPanePages { get; private set; }

        #endregion

        #region METHODS

        public void ApplyStatusBarMessage(StatusBarElementMessage message)
        {
            _statusBarManager.ApplySubElementMessage(message);
        }

        /// <param name="owner">The control that controls the dialogs</param>
        public bool Initialize(IWin32Window owner)
        {
            // Returns the hosted control's result unchanged.
            return _hostedControl.Initialize(owner);
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "All exceptions want to be caught from loading")]
        public void Load()
        {
            string fileName;
            // Cancelling the dialog returns false and leaves FileName, content and the Modified
            // flag untouched.
            if (FileHandler.GetOpenFileName(
                out fileName,
                _feature.SupportedFileTypes.GetDefaultExtension(),
                _feature.SupportedFileTypes.GetFilter(),
                string.Format(CultureInfo.CurrentCulture, ActivityMessages.Global_OpenItemEllipsis, _feature.ItemNoun), string.Empty, this))
            {
                // FileName is set before the load attempt, so it keeps the chosen path even if
                // loading then fails.
                FileName = fileName;
                try
                {
                    _hostedControl.LoadAction(fileName);
                    HostedControlStatusUpdated(new StatusMessage(StatusMessageType.Success, string.Format(CultureInfo.CurrentCulture, ActivityMessages.FeatureTabPage_ItemLoadedSuccessfully, _feature.ItemNoun.ToLower(CultureInfo.CurrentCulture), fileName)));
                    // Modified is cleared only on success. On failure the error message includes
                    // the exception text, and the flag keeps its earlier value.
                    Modified = false;
                }
                catch (Exception ex)
                {
                    HostedControlStatusUpdated(new StatusMessage(StatusMessageType.Error,
                                                                 string.Format(CultureInfo.CurrentCulture,
                                                                    ActivityMessages.FeatureTabPage_FailedToLoadItem,_feature.ItemNoun.ToLower(CultureInfo.CurrentCulture),
                                                                            fileName, ex.Message)));
                }
            }
        }

        public void Save()
        {
            // Only a file-based tab with no name yet opens a dialog. For example, with FileBased
            // false and FileName null, the else branch calls Save(null) with no prompt.
            if (string.IsNullOrEmpty(FileName) && FileBased)
            {
                SaveAs(string.Format(CultureInfo.CurrentCulture, ActivityMessages.Global_SaveItemEllipsis, _feature.ItemNoun));
            }
            else
            {
                Save(FileName);
            }
        }

        public void SaveAs()
        {
            if (!FileBased)
            {
                // Features that are not file based save without a dialog, passing null as the file
                // name.
                Save(null);
            }
            else
            {
                SaveAs(string.Format(CultureInfo.CurrentCulture, ActivityMessages.Global_SaveItemAsEllipsis, _feature.ItemNoun));
            }
        }

        public void SetModified(bool modified)
        {
            Modified = modified;
        }

        public void UpdateRibbonStatus()
        {
            _ribbonManager.UpdateState();
        }

        void IFeatureTab.RequestClose()
        {
            base.RequestClose();
        }

        protected override void HandleCopyInternal()
        {
        }

        protected override void HandleDestroyInternal()
        {
            // Disposes the task pane pages first, then the hosted control, then the two managers.
            TaskPanePages.Each(x => x.Dispose());
            _hostedControl.Dispose();
            _statusBarManager.Dispose();
            _ribbonManager.Dispose();
        }

        /// <summary>
        /// Refreshes the ribbon state every time this tab becomes selected.
        /// </summary>
        protected override void OnSelected()
        {
            UpdateRibbonStatus();
        }

        private void HostedControlStatusUpdated(IStatusMessage status)
        {
            // Converts the status into a status-bar message tagged with this tab's InstanceKey, so
            // it is tied to this hosted control.
            _statusBarManager.ApplyMainMessage(StatusMessageExtensions.ToStatusBarElementMessage(status, InstanceKey));
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "All exceptions want to be caught from saving")]
        private void Save(string fileName)
        {
            // FileName is overwritten before the save attempt, including with null, so a failed
            // save still changes it.
            FileName = fileName;
            try
            {
                _hostedControl.SaveAction(fileName);
                // A null or empty name picks the success message that omits the file name;
                // otherwise the path is included.
                if (string.IsNullOrEmpty(fileName))
                {
                    HostedControlStatusUpdated(new StatusMessage(StatusMessageType.Success, string.Format(CultureInfo.CurrentCulture, ActivityMessages.FeatureTabPage__0__saved_successfully, _feature.ItemNoun)));
                }
                else
                {
                    HostedControlStatusUpdated(new StatusMessage(StatusMessageType.Success, string.Format(CultureInfo.CurrentCulture, ActivityMessages.FeatureTabPage_ItemSavedSuccessfully, _feature.ItemNoun, fileName)));
                }
                Modified = false;
            }
            catch (Exception ex)
            {
                HostedControlStatusUpdated(new StatusMessage(StatusMessageType.Error,
                                                             string.Format(CultureInfo.CurrentCulture, ActivityMessages.FeatureTabPage_FailedToSaveItem,_feature.ItemNoun,
                                                                        fileName, ex.Message)));
            }
        }

        private void SaveAs(string dialogTitle)
        {
            // The tab is marked selected even if the user then cancels the dialog.
            Selected = true;
            string fileName;
            // The suggested name is the tab title run through GetSafeFileName with '_', then a dot
            // and the default extension. Cancelling skips the save.
            if (
                FileHandler.GetSaveFileName(
                    out fileName,
                    _feature.SupportedFileTypes.GetDefaultExtension(),
                    _feature.SupportedFileTypes.GetFilter(),
                    dialogTitle,
                    Title.GetSafeFileName('_')+"."+_feature.SupportedFileTypes.GetDefaultExtension(),
                    string.Empty,
                    this))
            {
                Save(fileName);
            }
        }

        #endregion
    }
}
