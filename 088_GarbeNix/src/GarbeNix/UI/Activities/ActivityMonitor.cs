/*
 * Shows a live window for one ActivityState: a tree of its message nodes, a progress bar and two
 * buttons. The constructor seeds the tree from the state's root message node. Unless the activity
 * has already finished, it then subscribes to global events, and update and finish events for this
 * same state are marshalled onto the form through InvokeSafe. Each update clamps the progress and
 * walks the message nodes again, adding tree nodes for unseen keys and patching the text and icon
 * of known ones. On finish the form either closes itself or turns its buttons into Close and Copy
 * Details.
 */
namespace GarbeNix.UI.Activities
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Drawing;
    using System.Globalization;
    using System.Runtime.InteropServices;
    using System.Text;
    using System.Windows.Forms;
    using ActivityLogs;
    using Common.Collections.Generic;
    using Common.Events;
    using Common.Helper;
    using Common.Messages;
    using Dialog;
    using Events;
    using Events.Global;
    using Helper;
    using Telerik.WinControls.UI;

    /// <summary>
    /// Activity monitor.
    /// </summary>
    public class ActivityMonitor : Form
    {
        /// <summary>
        /// Maps each message node's Key to the tree node built for it, so later walks update
        /// existing nodes in place and can find a child's parent.
        /// </summary>
        private readonly Dictionary<Guid, RadTreeNode> _nodeDictionary;

        /// <summary>
        /// Local lock for UpdateActivityMessages, so two reseeds of the tree and the dictionary
        /// cannot interleave; it is separate from the lock inside ActivityState.
        /// </summary>
        private readonly object _syncRoot;

        private readonly ActivityState _activityState;

        /// <summary>
        /// What the second button does: Cancel while the activity runs, then CopyDetails once
        /// ActivityFinished has run.
        /// </summary>
        private Action _action;

        /// <summary>
        /// These handler delegates are the instances passed to GlobalEventRouter.SubscribeTo.
        /// </summary>
        private readonly Action<ActivityStateUpdated> _activityStateUpdated;

        private readonly Action<ActivityStateActivityFinished> _activityStateActivityFinished;

        private readonly Action<HideActivityMonitor> _hideActivityMonitorEventAction;

        private IContainer _components = null;

        private RadTreeView _treeView;

        private RadLabel _progressLabel;

        private RadProgressBar _progressBar;

        private RadButton _cancelButton;

        private RadButton _backgroundButton;

        private Branding.MirrorHeader _mirrorHeader;

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityMonitor" /> class.
        /// </summary>
        /// <param name="activityState">The message-tree to diaply in the monitor.</param>
        public ActivityMonitor(ActivityState activityState)
        {
            _nodeDictionary = new Dictionary<Guid, RadTreeNode>();
            _syncRoot = new object();

            if (activityState == null)
            {
                throw new ArgumentNullException("activityState");
            }

            _activityState = activityState;

            // Must run before anything below touches _treeView, _mirrorHeader or the bottom-panel
            // controls, since it creates them.
            InitializeComponent();

            _treeView.NodeMouseDoubleClick += TreeViewOnNodeMouseDoubleClick;

            _mirrorHeader.Text = activityState.Title;

            if (activityState.RootMessageNode != null)
            {
                // Seeding happens before the finished check, so an already finished activity still
                // shows its full message tree.
                SeedFromActivityMessageNode(activityState.RootMessageNode.Clone());
            }

            if (activityState.IsFinished)
            {
                // For an already finished state the constructor stops here, so no global events
                // are subscribed and the progress and cancel settings below are skipped;
                // ActivityFinished hides the progress controls itself.
                ActivityFinished();
                return;
            }

            _activityStateUpdated = x =>
                {
                    // Events are global, so each monitor ignores updates that belong to another
                    // ActivityState instance.
                    if (ReferenceEquals(activityState, x.ActivityState))
                    {
                        this.InvokeSafe(ActivityStatusUpdated);
                    }
                };

            _activityStateActivityFinished = x =>
                {
                    if (ReferenceEquals(activityState, x.ActivityState))
                    {
                        this.InvokeSafe(ActivityFinished);
                    }
                };

            _hideActivityMonitorEventAction = x => this.InvokeSafe(Close);

            GlobalEventRouter.SubscribeTo(_activityStateUpdated);
            GlobalEventRouter.SubscribeTo(_activityStateActivityFinished);
            GlobalEventRouter.SubscribeTo(_hideActivityMonitorEventAction);

            // Both progress controls follow one flag: they are shown only when the activity
            // reports progress.
            _progressLabel.Visible = _progressBar.Visible = activityState.ShowsProgress;
            _cancelButton.Enabled = activityState.CanCancel;
            _action = Cancel;
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (_components != null))
            {
                _components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Appends the message details.
        /// </summary>
        /// <param name="args">The <see cref="PreRecurseEventArgs{ActivityMessageNode}" /> instance containing the event data.</param>
        /// <param name="messageBuilder">The message builder.</param>
        private static void AppendMessageNodeDetails(
            PreRecurseEventArgs<ActivityMessageNode> args, StringBuilder messageBuilder)
        {
            // Two spaces per tree level, e.g. a node at Level 2 is indented by four spaces in the
            // copied report.
            var whitespace = new string(' ', args.Level * 2);
            messageBuilder.AppendFormat(
                CultureInfo.CurrentCulture,
                ActivityMessages.ActivityMonitor_MessageLineFormat,
                whitespace,
                args.Item.MessageType.GetDescription(),
                args.Item.Text,
                Environment.NewLine);
        }

        /// <summary>
        /// Determines whether the specified message type is failure or warning.
        /// </summary>
        /// <param name="messageType">Type of the message.</param>
        /// <returns>
        /// 	<c>true</c> if the specified message type is failure or warning; otherwise, <c>false</c>.
        /// </returns>
        private static bool IsFailureMessageType(StatusMessageType messageType)
        {
            // Warnings count too, so a finished activity whose root is a warning keeps the monitor
            // open even with auto-close.
            return (messageType == StatusMessageType.Warning) || (messageType == StatusMessageType.Failure);
        }

        /// <summary>
        /// <para>Activities the finished.</para>
        /// </summary>
        private void ActivityFinished()
        {
            // Refreshes the tree first, so the final messages are visible before the buttons
            // change.
            UpdateActivityMessages();

            var shouldDisplayMonitor = (_activityState.RootMessageNode != null)
                && IsFailureMessageType(_activityState.RootMessageNode.MessageType);

            // Auto-close applies only when the root node is missing or is neither a warning nor a
            // failure; otherwise the user is left to read the messages.
            if (_activityState.ShouldAutoClose && (shouldDisplayMonitor == false))
            {
                Close();
                return;
            }

            _backgroundButton.Text = ActivityMessages.Global_Close;
            _cancelButton.Text = ActivityMessages.ActivityMonitor_Copy_Details;
            // From now on the former cancel button copies the report instead of cancelling.
            _action = CopyDetails;

            _progressLabel.Visible = _progressBar.Visible = false;
        }

        /// <summary>
        /// <para>Activities the status updated.</para>
        /// </summary>
        private void ActivityStatusUpdated()
        {
            try
            {
                // Clamps into the bar's own range; with a range of 0 to 100, a Progress of 130
                // shows as 100 and -5 as 0.
                var progress = Math.Min(
                    Math.Max(_activityState.Progress, _progressBar.Minimum), _progressBar.Maximum);
                _progressBar.Value1 = progress;
                _progressLabel.Text =
                    string.Format(CultureInfo.CurrentCulture, ActivityMessages.Global_ValuePercentage, progress);
            }
                // I know. It's bad. But Telerik controls behave badly when sending messages to the message queue 
                // asynchronously and then the monitor itself is closed and the control is disposed of.
            catch (ExternalException)
            {
            }

            // Runs outside the try block, so the tree is still refreshed when a progress update
            // was swallowed.
            UpdateActivityMessages();
        }

        /// <summary>
        /// <para>Adds the node.</para>
        /// </summary>
        /// <param name="nodes">The nodes.</param>
        /// <param name="messageNode">The message node.</param>
        private void AddNode(ICollection<RadTreeNode> nodes, ActivityMessageNode messageNode)
        {
            var type = messageNode.MessageType;

            // The displayed text has every line break flattened into a single space. "\r\n" is
            // replaced first so it becomes one space rather than two. A null Text gives an empty
            // label.
            var newNode = new RadTreeNode(
                messageNode.Text != null
                    ? messageNode.Text.Replace("\r\n", ImageResources.ActivityMonitor_VisitMessageNode__SingleSpace)
                        .Replace("\r", ImageResources.ActivityMonitor_VisitMessageNode__SingleSpace)
                        .Replace("\n", ImageResources.ActivityMonitor_VisitMessageNode__SingleSpace)
                    : string.Empty,
                type.GetImage(),
                true) { Tag = type, Name = messageNode.Text };

            // Dictionary.Add throws on a duplicate key; VisitMessageNode only calls this after a
            // failed lookup, which keeps keys unique.
            _nodeDictionary.Add(messageNode.Key, newNode);

            nodes.Add(newNode);
            _treeView.BringIntoView(newNode);
        }

        /// <summary>
        /// Handles the Click event of the BackgroundButton control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The instance containing the event data.</param>
        private void BackgroundButtonClick(object sender, EventArgs e)
        {
            // Hands the running activity to the background before closing. Closing the form does
            // not cancel the activity.
            GlobalEventRouter.PostEvent(new ActivitySentToBackground(_activityState.Activity));
            Close();
        }

        /// <summary>
        /// <para>Cancels this instance.</para>
        /// </summary>
        private void Cancel()
        {
            // Disabled before the request, so repeated clicks cannot send more cancels. It stays
            // disabled even when the cancel is refused.
            _cancelButton.Enabled = false;
            // CancelActivity returns false unless the state is running, cancellable and still
            // holds its activity, e.g. after RecordEnd has run.
            if (_activityState.CancelActivity() == false)
            {
                ErrorDialog.Show(
                    ActivityMessages.Activity_CoulNotCancel,
                    ActivityMessages.Activity_ActivityAlreadyFinished,
                    Application.ProductName,
                    this);
            }
        }

        /// <summary>
        /// Handles the Click event of the CancelButton control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The instance containing the event data.</param>
        private void CancelButtonClick(object sender, EventArgs e)
        {
            // Dispatches to whatever _action currently holds, Cancel or CopyDetails, so one button
            // serves both phases.
            _action.Raise();
        }

        /// <summary>
        /// Copies the details.
        /// </summary>
        private void CopyDetails()
        {
            try
            {
                var builder = new StringBuilder();
                builder.AppendLine(_activityState.Title);
                // Underline matches the title length, e.g. the title "Sync" is followed by "----".
                builder.AppendLine(new string('-', _activityState.Title.Length));

                builder.AppendFormat(
                    ActivityMessages.ActivityMonitor_Started_at___0__1_, _activityState.StartDateTimeUtc, Environment.NewLine);

                builder.AppendFormat(
                    ActivityMessages.ActivityMonitor_Ended_at___0__1_, _activityState.EndDateTimeUtc, Environment.NewLine);

                builder.AppendFormat(
                    ActivityMessages.ActivityMonitor_Status___0__1_, _activityState.Status.GetDescription(), Environment.NewLine);

                builder.AppendLine(new string('-', _activityState.Title.Length));

                var recursor = new Recursor<ActivityMessageNode>();

                // The handler captures builder, so each visited message node appends one indented
                // line to the same report.
                recursor.PreRecurseItem += (sender, args) => AppendMessageNodeDetails(args, builder);

                if (_activityState.RootMessageNode != null)
                {
                    recursor.RecurseWithTopLevelEvents(_activityState.RootMessageNode.Clone());
                }

                // Windows Forms raises ExternalException when the clipboard cannot be set, which
                // is the case handled below.
                Clipboard.SetText(builder.ToString());

                InfoDialog.Show(
                    ActivityMessages.ActivityMonitor_Activity_details_copied_to_clipboard,
                    ActivityMessages.ActivityMonitor_The_details_of_the_activity_have_been_copied_to_the_clipboard,
                    Application.ProductName,
                    this);
            }
            catch (ExternalException exception)
            {
                ErrorDialog.Show(
                    ActivityMessages.ActivityMonitor_Could_not_copy_activity_details,
                    string.Format(
                        CultureInfo.CurrentCulture,
                        ActivityMessages.ActivityMonitor_An_error_occurred_while_copying_details_to_the_clipboard____0__,
                        exception.Message),
                    Application.ProductName,
                    this);
            }
        }

        /// <summary>
        /// Seeds the with state.
        /// </summary>
        /// <param name="state">The state.</param>
        private void SeedFromActivityMessageNode(ActivityMessageNode state)
        {
            var recursor = new Recursor<ActivityMessageNode>();
            recursor.PreRecurseItem += VisitMessageNode;

            // Every visited node goes through VisitMessageNode, which either adds it or updates
            // the tree node already keyed to it.
            recursor.RecurseWithTopLevelEvents(state);
        }

        /// <summary>
        /// Treeview_s the on node mouse double click.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="radTreeViewEventArgs">The <see cref="Telerik.WinControls.UI.RadTreeViewEventArgs"/> instance containing the event data.</param>
        private void TreeViewOnNodeMouseDoubleClick(object sender, RadTreeViewEventArgs radTreeViewEventArgs)
        {
            // Node.Name holds the original message text, so the dialog shows the message with its
            // line breaks intact.
            InfoDialog.Show(_activityState.Title, radTreeViewEventArgs.Node.Name, Application.ProductName, this);
        }

        /// <summary>
        ///   Updates the activity messages.
        /// </summary>
        private void UpdateActivityMessages()
        {
            lock (_syncRoot)
            {
                // It's possible that the activity was erased from the manager and hence the StatusUi update and the activity detail were also erased
                if (_activityState.RootMessageNode == null)
                {
                    return;
                }

                // Walks the result of Clone() rather than the live root node.
                SeedFromActivityMessageNode(_activityState.RootMessageNode.Clone());
            }
        }

        /// <summary>
        /// Visits the message node.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="preRecurseEventArgs">The <see cref="PreRecurseEventArgs{ActivityMessageNode}" /> instance containing the event data.</param>
        private void VisitMessageNode(object sender, PreRecurseEventArgs<ActivityMessageNode> preRecurseEventArgs)
        {
            RadTreeNode node;
            var messageNode = preRecurseEventArgs.Item;
            var type = messageNode.MessageType;

            if (_nodeDictionary.TryGetValue(messageNode.Key, out node))
            {
                // Text is rewritten only when the message reports a change, and the flag is
                // cleared so the next walk leaves it alone.
                if (messageNode.TextDirty)
                {
                    // Strange bug in RadTreeView. When text contains \r\n then node height increases massively.
                    var newText = messageNode.Text.Replace("\r\n", ImageResources.ActivityMonitor_VisitMessageNode__SingleSpace)
                        .Replace("\r", ImageResources.ActivityMonitor_VisitMessageNode__SingleSpace)
                        .Replace("\n", ImageResources.ActivityMonitor_VisitMessageNode__SingleSpace);
                    node.Text = newText;
                    node.Name = messageNode.Text;
                    messageNode.TextDirty = false;
                }

                // The icon is replaced only when the stored type differs or the Tag holds no
                // message type at all.
                if (!(node.Tag is StatusMessageType) || ((StatusMessageType)node.Tag != type))
                {
                    node.Image = type.GetImage();
                    node.Tag = type;
                }
            }
            else
            {
                // Level 0 items become top-level tree nodes; deeper items are attached under their
                // parent's tree node.
                if (preRecurseEventArgs.Level == 0)
                {
                    AddNode(_treeView.Nodes, messageNode); // Addd to the parent list
                }
                else
                {
                    // A child whose parent has no tree node yet is skipped on this walk. A later
                    // walk can add it once the parent exists.
                    if (_nodeDictionary.TryGetValue(preRecurseEventArgs.Parent.Key, out node))
                    {
                        AddNode(node.Nodes, messageNode); // Add to the retrieved parent node
                    }
                }
            }
        }

        /// <summary>
        /// InitializeComponent
        /// </summary>
        [SuppressMessage(
            "Microsoft.Reliability",
            "CA2000:Dispose objects before losing scope",
            Justification = "Generated code")]
        private void InitializeComponent()
        {
            this._mirrorHeader = new global::GarbeNix.UI.Branding.MirrorHeader();
            var bottomPanel = new Panel();
            this._cancelButton = new Telerik.WinControls.UI.RadButton();
            this._progressLabel = new Telerik.WinControls.UI.RadLabel();
            this._progressBar = new Telerik.WinControls.UI.RadProgressBar();
            this._backgroundButton = new Telerik.WinControls.UI.RadButton();
            this._treeView = new Telerik.WinControls.UI.RadTreeView();
            bottomPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._cancelButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this._progressLabel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this._progressBar)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this._backgroundButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this._treeView)).BeginInit();
            this.SuspendLayout();
            // 
            // headerMirror
            // 
            this._mirrorHeader.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right));
            this._mirrorHeader.BackColor = System.Drawing.Color.White;
            this._mirrorHeader.Font = new System.Drawing.Font("Segoe UI", 14.25F, System.Drawing.FontStyle.Bold);
            this._mirrorHeader.Image = null;
            this._mirrorHeader.Location = new System.Drawing.Point(0, 0);
            this._mirrorHeader.Margin = new System.Windows.Forms.Padding(0, 0, 0, 0);
            this._mirrorHeader.Name = "mirrorHeader";
            this._mirrorHeader.Size = new System.Drawing.Size(610, 32);
            this._mirrorHeader.TabIndex = 5;
            this._mirrorHeader.Text = ActivityMessages.ActivityMonitor_ActivityName;
            // 
            // bottomPanel
            // 
            bottomPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            bottomPanel.BackColor = System.Drawing.Color.FromArgb(224, 224, 224);
            bottomPanel.Controls.Add(this._cancelButton);
            bottomPanel.Controls.Add(this._progressLabel);
            bottomPanel.Controls.Add(this._progressBar);
            bottomPanel.Controls.Add(this._backgroundButton);
            bottomPanel.Location = new System.Drawing.Point(0, 347);
            bottomPanel.Margin = new System.Windows.Forms.Padding(0, 0, 0, 0);
            bottomPanel.Name = "bottomPanel";
            bottomPanel.Size = new System.Drawing.Size(610, 48);
            bottomPanel.TabIndex = 6;
            // 
            // _cancel
            // 
            this._cancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._cancelButton.Location = new System.Drawing.Point(382, 12);
            this._cancelButton.Margin = new System.Windows.Forms.Padding(3, 12, 6, 12);
            this._cancelButton.Name = "cancelButton";
            this._cancelButton.Size = new System.Drawing.Size(102, 24);
            this._cancelButton.TabIndex = 2;
            this._cancelButton.Text = ActivityMessages.Global_Cancel;
            this._cancelButton.Click += this.CancelButtonClick;
            // 
            // _progressLabel
            // 
            this._progressLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._progressLabel.Font = new System.Drawing.Font("Segoe UI", 11.25F);
            this._progressLabel.Location = new System.Drawing.Point(309, 11);
            this._progressLabel.Name = "progressLabel";
            this._progressLabel.Size = new System.Drawing.Size(28, 24);
            this._progressLabel.TabIndex = 6;
            this._progressLabel.Text = string.Format(CultureInfo.CurrentCulture, ActivityMessages.Global_ValuePercentage, 0);
            // 
            // _progressBar
            // 
            this._progressBar.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this._progressBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this._progressBar.ImageIndex = -1;
            this._progressBar.ImageLayout = System.Windows.Forms.ImageLayout.Center;
            this._progressBar.Location = new System.Drawing.Point(13, 12);
            this._progressBar.Name = "progressBar";
            this._progressBar.SeparatorColor1 = System.Drawing.Color.White;
            this._progressBar.SeparatorColor2 = System.Drawing.Color.White;
            this._progressBar.SeparatorColor3 = System.Drawing.Color.White;
            this._progressBar.SeparatorColor4 = System.Drawing.Color.White;
            this._progressBar.Size = new System.Drawing.Size(290, 23);
            this._progressBar.TabIndex = 5;
            // 
            // _background
            // 
            this._backgroundButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._backgroundButton.Location = new System.Drawing.Point(493, 12);
            this._backgroundButton.Margin = new System.Windows.Forms.Padding(3, 12, 6, 12);
            this._backgroundButton.Name = "backgroundButton";
            this._backgroundButton.Size = new System.Drawing.Size(102, 24);
            this._backgroundButton.TabIndex = 4;
            this._backgroundButton.Text = ActivityMessages.ActivityMonitor_ToBackground;
            this._backgroundButton.Click += this.BackgroundButtonClick;
            // 
            // _treeView
            // 
            this._treeView.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this._treeView.Location = new System.Drawing.Point(0, 32);
            this._treeView.Margin = new System.Windows.Forms.Padding(0, 0, 0, 0);
            this._treeView.Name = "treeView";
            this._treeView.Size = new System.Drawing.Size(610, 315);
            this._treeView.SpacingBetweenNodes = -1;
            this._treeView.TabIndex = 7;
            // 
            // ActivityMonitorForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(610, 395);
            this.Controls.Add(this._treeView);
            this.Controls.Add(bottomPanel);
            this.Controls.Add(this._mirrorHeader);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(465, 358);
            this.Name = "ActivityMonitor";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = ActivityMessages.ActivityMonitor_Title;
            bottomPanel.ResumeLayout(false);
            bottomPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._cancelButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this._progressLabel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this._progressBar)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this._backgroundButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this._treeView)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
