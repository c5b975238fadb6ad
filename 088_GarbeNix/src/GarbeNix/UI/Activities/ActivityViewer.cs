/*
 * A user control with two tab pages. The first lists activity states that arrive through the
 * global event router. The second lists activity logs found by a background searcher. Each status
 * update is stored under a lock and then handed to SeedList through InvokeSafe; SeedList rebuilds
 * the sorted list only while Active is true. A search collects parameters in a dialog, clears the
 * old results and starts the searcher, whose event handlers re-enter themselves on the UI thread
 * before touching controls. Both Open buttons, and double clicks on either list, post a monitor
 * request for the selected state.
 */
#region References

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ActivityLogs;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Events;
using GarbeNix.UI.Events.Global;
using GarbeNix.UI.Helper;
using GarbeNix.UI.PagedContainers;
using Telerik.WinControls.UI;
using TabControl = GarbeNix.UI.PagedContainers.TabControl;
using TabPage = GarbeNix.UI.PagedContainers.TabPage;

#endregion

namespace GarbeNix.UI.Activities
{
    public class ActivityViewer : UserControl
    {
        /// <summary>
        /// Kept in a field so the subscription holds one fixed delegate instance; it passes only
        /// the States list of each event to HandleStatusUpdate.
        /// </summary>
        private readonly Action<ActivityStatesEvent> _activityStatesUpdated;
        private readonly ActivityLogSearcher _searcher = new ActivityLogSearcher();
        /// <summary>
        /// The same comparer orders both lists, so live and searched activities appear in the same
        /// order.
        /// </summary>
        private readonly IComparer<ActivityState> _stateComparer = new ActivityStateComparer();
        /// <summary>
        /// Gates SeedList: while false, updates are stored but the list is not rebuilt.
        /// </summary>
        private bool _active;
        /// <summary>
        /// Latest snapshot from the router; null until the first update arrives, and SeedList then
        /// shows an empty list with a zero count.
        /// </summary>
        private IList<ActivityState> _lastActivityStates;
        /// <summary>
        /// Null before the first search; otherwise it is fed back into the dialog so it opens with
        /// the previous values.
        /// </summary>
        private ActivityLogSearchParameters _searchParameters;
        private IContainer components;
        private TabPage activitiesTabPage;
        private RadButton cancelActivityButton;
        private RadButton openActivityButton;
        private ActivityListBox activitiesList;
        private TabPage searchActivitiesTabPage;
        
        private RadLabel activityCountLabel;
        private RadButton openSearchItemButton;
        private RadLabel searchResultCountLabel;
        private RadButton cancelSearchButton;
        private RadButton searchButton;
        private ActivityListBox searchResultList;

        public ActivityViewer()
        {
            InitializeComponent();

            _activityStatesUpdated = x => HandleStatusUpdate(x.States);

            _searcher.ActivityFound += SearcherOnActivityLogFound;
            _searcher.SearchFailed += SearcherOnSearchFailed;
            _searcher.LoadFailed += SearcherOnSearchError;
            _searcher.SearchCompleted += SearcherOnSearchFinished;

            GlobalEventRouter.SubscribeTo(_activityStatesUpdated);
        }

        public bool Active
        {
            get { return _active; }
            set
            {
                _active = value;

                // Turning the control on rebuilds from the stored snapshot, so updates that
                // arrived while inactive still show up; turning it off leaves the list as it was.
                if (_active) SeedList();
            }
        }

        private void ActivitiesListSelectedIndexChanged(object sender, EventArgs e)
        {
            openActivityButton.Enabled = activitiesList.SelectedIndex >= 0;

            // Cancel is offered only when the selected activity is still running and reports that
            // it can be cancelled.
            cancelActivityButton.Enabled = activitiesList.SelectedItem != null
                                           && activitiesList.SelectedItem.IsRunning
                                           && activitiesList.SelectedItem.CanCancel;
        }

        private void CancelActivityButtonClick(object sender, EventArgs e)
        {
            ActivityState state = activitiesList.SelectedItem;

            if (state != null)
            {
                // A false result is reported as the activity having already finished; the button
                // is disabled in either case.
                if (!state.CancelActivity())
                    ErrorDialog.Show(
                        ActivityMessages.Activity_CoulNotCancel,
                        ActivityMessages.Activity_ActivityAlreadyFinished,
                        Application.ProductName,
                        this);

                cancelActivityButton.Enabled = false;
            }
        }

        private void CancelSearchButtonClick(object sender, EventArgs e)
        {
            _searcher.CancelSearch();
            cancelSearchButton.Enabled = false;
        }

        private void HandleStatusUpdate(IList<ActivityState> states)
        {
            // Only the reference swap is locked; SeedList reads it under the same lock, possibly
            // from another thread.
            lock(ListLock) _lastActivityStates = states;

            this.InvokeSafe(SeedList);
        }

        private void OpenActivityButtonClick(object sender, EventArgs e)
        {
            ActivityState state = activitiesList.SelectedItem;

            if (state != null) GlobalEventRouter.PostEvent(new ActivityStateMonitorRequested(state));
        }

        private void OpenSearchItemButtonClick(object sender, EventArgs e)
        {
            ActivityState state = searchResultList.SelectedItem;

            if (state != null) GlobalEventRouter.PostEvent(new ActivityStateMonitorRequested(state));
        }

        private void SearchButtonClick(object sender, EventArgs e)
        {
            using(var parametersForm = new ActivityLogSearchParametersInputForm())
            {
                parametersForm.Apply(_searchParameters);

                // A cancelled dialog keeps the previous parameters and results untouched.
                if (parametersForm.ShowDialog() != DialogResult.OK) 
                    return;

                _searchParameters = parametersForm.Result;

                // Search is disabled until the searcher reports completion, which prevents two
                // searches from filling the same list.
                searchResultList.Items.Clear();
                cancelSearchButton.Enabled = true;
                searchButton.Enabled = false;
                openSearchItemButton.Enabled = false;

                _searcher.StartSearch(_searchParameters);
            }
        }

        private void SearcherOnActivityLogFound(object sender, ActivityStateEventArgs activityLogFoundEventArgs)
        {
            if (InvokeRequired)
            {
                 // Re-enters this handler on the UI thread, then returns so the off-thread call
                 // never touches controls.
                 this.InvokeSafe(()=>SearcherOnActivityLogFound(sender, activityLogFoundEventArgs));
                return;
            }

            // Each new result rebuilds the whole list: with 3 items shown and a fourth found, all
            // 4 are sorted and re-added.
            var sortedItems = new List<ActivityState>(searchResultList.Items) {activityLogFoundEventArgs.ActivityState};
            sortedItems.Sort(_stateComparer);
            
            searchResultList.Items.Clear();
            searchResultList.Items.AddRange(sortedItems);

            // Exactly one item uses the singular text; any other count, including 0, is formatted
            // into the plural text.
            searchResultCountLabel.Text = searchResultList.Items.Count == 1
                                        ? ActivityMessages.ActivityViewer_ActivitiesListedSingular
                                        : string.Format(
                                              CultureInfo.CurrentCulture,
                                              ActivityMessages.ActivityViewer_ActivitiesListedPlural,
                                              searchResultList.Items.Count);
        }

        private void SearcherOnSearchError(object sender, ErrorEventArgs errorEventArgs)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(()=>SearcherOnSearchError(sender, errorEventArgs));
                return;
            }

            // A load error only reports the exception; unlike a failed search, it leaves the
            // button states alone.
            ExceptionDialog.Show(
                errorEventArgs.GetException(),
                ActivityMessages.ActivityViewer_SearchingActivityLogs,
                true,
                Assembly.GetExecutingAssembly(),
                this);
        }

        private void SearcherOnSearchFailed(object sender, ErrorEventArgs errorEventArgs)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(()=>SearcherOnSearchFailed(sender, errorEventArgs));
                return;
            }

            // A failed search disables Cancel but leaves Search as it was.
            cancelSearchButton.Enabled = false;

            ExceptionDialog.Show(
                errorEventArgs.GetException(),
                ActivityMessages.ActivityViewer_SearchingActivityLogs,
                false,
                Assembly.GetExecutingAssembly(),
                this);
        }

        private void SearcherOnSearchFinished(object sender, EventArgs eventArgs)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(()=>SearcherOnSearchFinished(sender, eventArgs));
                return;
            }

            // Completion restores the search controls; Open stays disabled until a result is
            // selected.
            searchButton.Enabled = true;
            cancelSearchButton.Enabled = false;
        }

        private void SearchResultListSelectedIndexChanged(object sender, EventArgs e)
        {
            openSearchItemButton.Enabled = searchResultList.SelectedIndex >= 0;
        }

        private void SeedList()
        {
            // Also guards the InvokeSafe path, so router updates do nothing visible while
            // inactive.
            if (!_active) return;

            IEnumerable<ActivityState> states;
            // Only the reference is read under the lock; the list itself is enumerated outside it.
            lock(ListLock) states = _lastActivityStates;

            // The selection is remembered before clearing and reassigned afterwards, so a refresh
            // does not drop what the user picked.
            ActivityState selectedItem = activitiesList.SelectedItem;

            activitiesList.Items.Clear();

            // A null snapshot simply leaves the list empty.
            if (states != null) states.OrderBy(x => x, _stateComparer).Each(x=>activitiesList.Items.Add(x));

            activityCountLabel.Text = activitiesList.Items.Count == 1
                                    ? ActivityMessages.ActivityViewer_ActivitiesListedSingular
                                    : string.Format(
                                          CultureInfo.CurrentCulture,
                                          ActivityMessages.ActivityViewer_ActivitiesListedPlural,
                                          activitiesList.Items.Count);

            activitiesList.SelectedItem = selectedItem;
        }

        private void TabPagePaint(object sender, PaintEventArgs e)
        {
            // Draws a one-pixel gray rule across the top edge of whichever tab page is painting.
            e.Graphics.DrawLine(Pens.Gray, 0, 0, ClientSize.Width, 0);
        }

        protected override void Dispose(bool disposing)
        {
            if(disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        [SuppressMessage(
            "Microsoft.Reliability",
            "CA2000:Dispose objects before losing scope",
            Justification = "Generated code.")]
        private void InitializeComponent()
        {
            activitiesTabPage = new TabPage();
            activityCountLabel = new RadLabel();
            cancelActivityButton = new RadButton();
            openActivityButton = new RadButton();
            activitiesList = new ActivityListBox();
            searchActivitiesTabPage = new TabPage();
            openSearchItemButton = new RadButton();
            searchResultCountLabel = new RadLabel();
            cancelSearchButton = new RadButton();
            searchButton = new RadButton();
            searchResultList = new ActivityListBox();
            var tabControl1 = new TabControl();
            tabControl1.SuspendLayout();
            activitiesTabPage.SuspendLayout();
            ((ISupportInitialize)(activityCountLabel)).BeginInit();
            ((ISupportInitialize)(cancelActivityButton)).BeginInit();
            ((ISupportInitialize)(openActivityButton)).BeginInit();
            searchActivitiesTabPage.SuspendLayout();
            ((ISupportInitialize)(openSearchItemButton)).BeginInit();
            ((ISupportInitialize)(searchResultCountLabel)).BeginInit();
            ((ISupportInitialize)(cancelSearchButton)).BeginInit();
            ((ISupportInitialize)(searchButton)).BeginInit();
            SuspendLayout();
            // 
            // tabControl1
            // 
            tabControl1.AlwaysShowTabHeaders = false;
            tabControl1.Dock = DockStyle.Fill;
            tabControl1.Font = new Font("Segoe UI", 12F, FontStyle.Regular, GraphicsUnit.World);
            tabControl1.HoverPreview = false;
            tabControl1.Location = new Point(0, 0);
            tabControl1.Name = "tabControl1";
            tabControl1.SelectedIndex = 0;
            tabControl1.SelectedTab = activitiesTabPage;
            tabControl1.ShowLogoWhenEmpty = false;
            tabControl1.Size = new Size(583, 415);
            tabControl1.TabCloseButtonVisible = false;
            tabControl1.TabContextMenuEnabled = false;
            tabControl1.TabIndex = 0;
            tabControl1.TabPages.Add(activitiesTabPage);
            tabControl1.TabPages.Add(searchActivitiesTabPage);
            tabControl1.TabsDraggable = false;
            tabControl1.TabSelectorEventMode = false;
            tabControl1.TabSelectorsVisible = false;
            // 
            // activitiesTabPage
            // 
            activitiesTabPage.Controls.Add(activityCountLabel);
            activitiesTabPage.Controls.Add(cancelActivityButton);
            activitiesTabPage.Controls.Add(openActivityButton);
            activitiesTabPage.Controls.Add(activitiesList);
            activitiesTabPage.FileBased = false;
            activitiesTabPage.FileName = null;
            activitiesTabPage.Location = new Point(0, 22);
            activitiesTabPage.Name = "activitiesTabPage";
            activitiesTabPage.Savable = true;
            activitiesTabPage.Size = new Size(583, 393);
            activitiesTabPage.Subtitle = null;
            activitiesTabPage.TabIndex = 2;
            activitiesTabPage.Title = ActivityMessages.ActivityViewer_ThisSession;
            activitiesTabPage.VisualStylesBorder = false;
            activitiesTabPage.Paint += TabPagePaint;
            // 
            // activityCountLabel
            // 
            activityCountLabel.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Left)));
            activityCountLabel.Location = new Point(12, 364);
            activityCountLabel.Name = "activityCountLabel";
            activityCountLabel.Size = new Size(99, 19);
            activityCountLabel.TabIndex = 2;
            activityCountLabel.Text = String.Format(CultureInfo.CurrentCulture, ActivityMessages.ActivityViewer_ActivitiesListedPlural, 0);
            // 
            // cancelActivityButton
            // 
            cancelActivityButton.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
            cancelActivityButton.Enabled = false;
            cancelActivityButton.Location = new Point(481, 45);
            cancelActivityButton.Margin = new Padding(6, 6, 12, 3);
            cancelActivityButton.Name = "cancelActivityButton";
            cancelActivityButton.Size = new Size(90, 24);
            cancelActivityButton.TabIndex = 1;
            cancelActivityButton.Text = ActivityMessages.Global_Cancel;
            cancelActivityButton.Click += CancelActivityButtonClick;
            // 
            // openActivityButton
            // 
            openActivityButton.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
            openActivityButton.Enabled = false;
            openActivityButton.Location = new Point(481, 9);
            openActivityButton.Margin = new Padding(6, 12, 12, 6);
            openActivityButton.Name = "openActivityButton";
            openActivityButton.Size = new Size(90, 24);
            openActivityButton.TabIndex = 1;
            openActivityButton.Text = ActivityMessages.Global_Open;
            openActivityButton.Click += OpenActivityButtonClick;
            // 
            // activitiesList
            // 
            activitiesList.AllowMultiSelect = false;
            activitiesList.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom)
            | AnchorStyles.Left)
            | AnchorStyles.Right)));
            activitiesList.AutoFocusOnMouseEnter = false;
            activitiesList.AutoScroll = true;
            activitiesList.AutoScrollMinSize = new Size(407, 0);
            activitiesList.BackColor = Color.White;
            activitiesList.BorderColor = Color.Black;
            activitiesList.CurrentHoverItem = -1;
            activitiesList.Font = new Font("Segoe UI", 9F);
            activitiesList.Location = new Point(12, 9);
            activitiesList.Margin = new Padding(12, 12, 6, 3);
            activitiesList.Name = "activitiesList";
            activitiesList.SelectedIndex = -1;
            activitiesList.SelectedItem = null;
            activitiesList.Size = new Size(457, 349);
            activitiesList.TabIndex = 0;
            activitiesList.TooltipAnchorType = GarbeNix.UI.ToolTip.ToolTipWindowAnchorType.BottomTopCentered;
            activitiesList.SelectedIndexChanged += ActivitiesListSelectedIndexChanged;
            activitiesList.DoubleClick += OpenActivityButtonClick;
            // 
            // searchActivitiesTabPage
            // 
            searchActivitiesTabPage.Controls.Add(openSearchItemButton);
            searchActivitiesTabPage.Controls.Add(searchResultCountLabel);
            searchActivitiesTabPage.Controls.Add(cancelSearchButton);
            searchActivitiesTabPage.Controls.Add(searchButton);
            searchActivitiesTabPage.Controls.Add(searchResultList);
            searchActivitiesTabPage.FileBased = false;
            searchActivitiesTabPage.FileName = null;
            searchActivitiesTabPage.Location = new Point(0, 22);
            searchActivitiesTabPage.Name = "searchActivitiesTabPage";
            searchActivitiesTabPage.Savable = true;
            searchActivitiesTabPage.Selected = false;
            searchActivitiesTabPage.Size = new Size(583, 393);
            searchActivitiesTabPage.Subtitle = null;
            searchActivitiesTabPage.TabIndex = 3;
            searchActivitiesTabPage.Title = ActivityMessages.Global_Search;
            searchActivitiesTabPage.VisualStylesBorder = false;
            searchActivitiesTabPage.Paint += TabPagePaint;
            // 
            // openSearchItemButton
            // 
            openSearchItemButton.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
            openSearchItemButton.Enabled = false;
            openSearchItemButton.Location = new Point(481, 45);
            openSearchItemButton.Margin = new Padding(6, 6, 12, 6);
            openSearchItemButton.Name = "openSearchItemButton";
            openSearchItemButton.Size = new Size(90, 24);
            openSearchItemButton.TabIndex = 6;
            openSearchItemButton.Text = ActivityMessages.Global_Open;
            openSearchItemButton.Click += OpenSearchItemButtonClick;
            // 
            // searchResultCountLabel
            // 
            searchResultCountLabel.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Left)));
            searchResultCountLabel.Location = new Point(12, 364);
            searchResultCountLabel.Name = "searchResultCountLabel";
            searchResultCountLabel.Size = new Size(99, 19);
            searchResultCountLabel.TabIndex = 6;
            searchResultCountLabel.Text = String.Format(CultureInfo.CurrentCulture, ActivityMessages.ActivityViewer_ActivitiesListedPlural, 0);
            // 
            // cancelSearchButton
            // 
            cancelSearchButton.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
            cancelSearchButton.Enabled = false;
            cancelSearchButton.Location = new Point(481, 81);
            cancelSearchButton.Margin = new Padding(6, 6, 12, 6);
            cancelSearchButton.Name = "cancelSearchButton";
            cancelSearchButton.Size = new Size(90, 24);
            cancelSearchButton.TabIndex = 5;
            cancelSearchButton.Text = ActivityMessages.Global_Cancel;
            cancelSearchButton.Click += CancelSearchButtonClick;
            // 
            // searchButton
            // 
            searchButton.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
            searchButton.Location = new Point(481, 9);
            searchButton.Margin = new Padding(6, 12, 12, 6);
            searchButton.Name = "searchButton";
            searchButton.Size = new Size(90, 24);
            searchButton.TabIndex = 4;
            searchButton.Text = ActivityMessages.Global_Search;
            searchButton.Click += SearchButtonClick;
            // 
            // searchResultList
            // 
            searchResultList.AllowMultiSelect = false;
            searchResultList.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom)
            | AnchorStyles.Left)
            | AnchorStyles.Right)));
            searchResultList.AutoFocusOnMouseEnter = false;
            searchResultList.AutoScroll = true;
            searchResultList.AutoScrollMinSize = new Size(407, 0);
            searchResultList.BackColor = Color.White;
            searchResultList.BorderColor = Color.Black;
            searchResultList.CurrentHoverItem = -1;
            searchResultList.Font = new Font("Segoe UI", 9F);
            searchResultList.Location = new Point(12, 9);
            searchResultList.Margin = new Padding(12, 12, 6, 3);
            searchResultList.Name = "searchResultList";
            searchResultList.SelectedIndex = -1;
            searchResultList.SelectedItem = null;
            searchResultList.Size = new Size(457, 349);
            searchResultList.TabIndex = 3;
            searchResultList.TooltipAnchorType = GarbeNix.UI.ToolTip.ToolTipWindowAnchorType.BottomTopCentered;
            searchResultList.SelectedIndexChanged += SearchResultListSelectedIndexChanged;
            searchResultList.DoubleClick += OpenSearchItemButtonClick;
            // 
            // ActivityViewer
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = Color.White;
            Controls.Add(tabControl1);
            Name = "ActivityViewer";
            Size = new Size(583, 415);
            tabControl1.ResumeLayout(false);
            activitiesTabPage.ResumeLayout(false);
            activitiesTabPage.PerformLayout();
            ((ISupportInitialize)(activityCountLabel)).EndInit();
            ((ISupportInitialize)(cancelActivityButton)).EndInit();
            ((ISupportInitialize)(openActivityButton)).EndInit();
            searchActivitiesTabPage.ResumeLayout(false);
            searchActivitiesTabPage.PerformLayout();
            ((ISupportInitialize)(openSearchItemButton)).EndInit();
            ((ISupportInitialize)(searchResultCountLabel)).EndInit();
            ((ISupportInitialize)(cancelSearchButton)).EndInit();
            ((ISupportInitialize)(searchButton)).EndInit();
            ResumeLayout(false);

        }

        /// <summary>
        /// Static, so every ActivityViewer instance shares one lock even though each has its own
        /// snapshot field.
        /// </summary>
        private static readonly object ListLock = new object();
    }
}
