#define CODE_ANALYSIS

namespace GarbeNix.UI.Wizard
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Linq;
    using System.Windows.Forms;

    using Events;

    using GarbeNix.Common.Helper;

    using PagedContainers;

    using GarbeNix.Common.Collections.Generic;

    using UI;
    using UI.Events;

    /// <summary>
    /// A wizard control, a custom user control
    /// </summary>
    [ToolboxBitmap(typeof(WizardControl))]
    [Designer(typeof(WizardControlDesigner))]
    public sealed partial class WizardControl : UserControl
    {
        NotebookPage _activePageAtStartOfNavigation;
        bool _automaticButtonDisabling = true;
        bool _notebookChangingPage;
        Padding _pageMargin;
        bool _shown;

        /// <summary>
        /// Default constructor
        /// </summary>
        public WizardControl()
        {
            InitializeComponent();


            // colors and button properties
            this.NextButtonProperties         = new ButtonProperties(true, true, this.nextBtn_);
            this.BackButtonProperties         = new ButtonProperties(true, true, this.backBtn_);
            this.FinishButtonProperties       = new ButtonProperties(true, true, this.finishBtn_);
            this.CancelButtonProperties       = new ButtonProperties(true, true, this.cancelBtn_);

            this.BackColor                    = Color.FromKnownColor(KnownColor.ControlLightLight);
            this.notebookControl_.BackColor   = Color.FromKnownColor(KnownColor.ControlLightLight);
            this.chunkyTabs_.BackColor        = Color.FromKnownColor(KnownColor.ControlLightLight);

            // Set after InitializeComponent so it overrides the designer font.
            this.Font                         = new System.Drawing.Font("Segoe UI", 9F);

            // DoLayout reads this margin, so it must be set before the DoLayout call at the end of
            // the constructor.
            this._pageMargin                  = new Padding(16, 16, 16, 16);

            // events
            this.notebookControl_.PageAdded          += this.NotebookControlPageAdded;
            this.notebookControl_.PageRemoved        += this.NotebookControlPageRemoved;
            this.notebookControl_.PagesCleared       += this.NotebookControlPagesCleared;
            this.notebookControl_.PageChanged        += this.NotebookControlPageChanged;

            this.notebookControl_.ActivePageChanged  += this.NotebookControlActivePageChanged;
            this.notebookControl_.ActivePageChanging += this.NotebookControlBeforeActivePageChange;

            this.chunkyTabs_.ActiveTabChanged        += this.ChunkyTabsActiveTabChanged;
            this.chunkyTabs_.ActiveTabChanging       += this.ChunkyTabsBeforeActiveTabChange;
            this.chunkyTabs_.MinimumModeChanged      += this.ChunkyTabsMinimumModeChanged;
            this.chunkyTabs_.ExtraButtonDownChanged  += this.ChunkyTabsExtraButtonDownChanged;

            // This lays out the pages once with the margins and colours just set, before the first
            // resize or visibility change.
            this.DoLayout();
        }

        /// <summary>
        /// Event raised after the active wizard page has changed.
        /// May not be raised if  <see cref="NotebookPage.Selectable" /> is false.
        /// </summary>
        public event EventHandler<Events.WizardActivePageChangedEventArgs> ActivePageChanged;
        /// <summary>
        /// Event raised before the active wizard page is about to change.
        /// May not be raised if  <see cref="NotebookPage.Selectable" /> is false.
        /// In this event you can can cancel the change but filling out the WizardActivePageChangingEventArgs.Allow property with false.
        /// </summary>
        public event EventHandler<Events.WizardActivePageChangingEventArgs> ActivePageChanging;
        /// <summary>
        /// Event raised when the back button has been clicked
        /// </summary>
        public event EventHandler<System.EventArgs> BackButtonClicked;
        /// <summary>
        /// Event raised when the cancel button has been clicked
        /// </summary>
        public event EventHandler<System.EventArgs> CancelButtonClicked;
        /// <summary>
        /// Event raised after the extra button has been toggled to the down state
        /// </summary>
        public event EventHandler<System.EventArgs> ExtraButtonDownChanged;
        /// <summary>
        /// Event raised when the finished button has been clicked
        /// </summary>
        public event EventHandler<System.EventArgs> Finished;
        /// <summary>
        /// Event raised when the finished button is about to be clicked
        /// </summary>
        public event EventHandler<GarbeNix.UI.Events.ChangingEventArgs> Finishing;
        /// <summary>
        /// Event raised after the minimum mode has changed.
        /// If you change the value of <see cref="MinimumMode"/> in this event, use Control.BeginInvoke() otherwise the transition might not display properly.
        /// </summary>
        public event EventHandler<System.EventArgs> MinimumModeChanged;
        /// <summary>
        /// Event raised when the next button has been clicked
        /// </summary>
        public event EventHandler<System.EventArgs> NextButtonClicked;

        /// <summary>
        /// The active wizard page, also know as the active page in the notebook control
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public PagedContainers.NotebookPage ActiveWizardPage
        {
            get
            {
                return this.notebookControl_.ActivePage;
            }
            set
            {
                // A null value is ignored and leaves the active page as it is.
                if(value != null)
                {
                    this.ActiveWizardPageIndex = value.SelectableIndex;
                }
            }
        }

        /// <summary>
        /// The active wizard page index. Also known as the active page selectable index in the notebook control
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int ActiveWizardPageIndex
        {
            get
            {
                // return the active page selectable index of the notebook control
                return this.notebookControl_.ActivePageSelectableIndex;
            }
            set
            {   
                // if all the pages in between are not unselectable, then the user will never see
                // stop at those pages. So check for exceptions and borrow the .ActivePageChanging event execution
                // logic to determine if a page is not allowed to become active

                this._activePageAtStartOfNavigation = this.notebookControl_.ActivePage;

                // Updates are suspended for the whole walk so the intermediate pages are not shown
                // one by one; EndUpdate sits in finally so a throwing handler cannot leave the
                // notebook suspended.
                this.notebookControl_.BeginUpdate();
                try
                {

                    // which direction are we moving?
                    int currentNbookIndex = this.notebookControl_.ActivePageSelectableIndex;
                    int newNbookIndex = value;

                    bool cancelled = false;

                    if(newNbookIndex > currentNbookIndex)
                    {
                        // move up the page indexes until we hit an exception
                        for(int i = currentNbookIndex + 1; i < newNbookIndex; i++)
                        {
                            this.notebookControl_.ActivePageSelectableIndex = i;
                            // If the index read back is not the one just set, a changing handler
                            // disallowed the page, so the walk stops where the notebook actually
                            // is.
                            if(this.notebookControl_.ActivePageSelectableIndex != i)
                            {
                                // not what we asked for, this page disallowed activtion
                                // bail out
                                cancelled = true;
                                break;
                            }
                        }
                    }
                    else
                    {
                        // move down the page indexes until we hit an exception
                        for(int i = currentNbookIndex - 1; i > newNbookIndex; i--)
                        {
                            this.notebookControl_.ActivePageSelectableIndex = i;
                            if(this.notebookControl_.ActivePageSelectableIndex != i)
                            {
                                // not what we asked for, this page disallowed activtion
                                // bail out
                                cancelled = true;
                                break;
                            }
                        }
                    }

                    // The target is requested only when no intermediate page refused, so a jump
                    // never skips past a page that blocked it.
                    if(cancelled == false)
                    {
                        // go to the page requested by the user
                        this.notebookControl_.ActivePageSelectableIndex = value;
                    }
                }
                finally
                {
                    notebookControl_.EndUpdate();
                }
            }
        }

        /// <summary>
        /// Indicates whether buttons are automatically disabled. By default button are automatically disabled according to the wizard behavior. ie. cannot press .next button if there is none.
        /// False causes the wizard to allow clicking without consideration for hitting the end etc.
        /// </summary>
        [Category("Behavior")]
        public bool AutomaticButtonDisabling
        {
            get
            {
                return _automaticButtonDisabling;
            }
            set
            {
                this._automaticButtonDisabling = value;
                if(value)
                {
                    this.ReviewButtonEnabledState();
                }
                else
                {
                    this.BackButtonProperties.InternallyEnabled = true;
                    this.NextButtonProperties.InternallyEnabled = true;
                }
            }
        }

        /// <summary>
        /// Button properties for the back button
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Buttons")]
        [Browsable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ButtonProperties BackButtonProperties { private set; get; }

        /// <summary>
        /// Button properties for the cancel button
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Buttons")]
        [Browsable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ButtonProperties CancelButtonProperties { private set; get; }

        /// <summary>
        /// Indicates if a back action is currently allowed based on the state of the wizard.
        /// </summary>
        public bool CanGoBack
        {
            get
            {
                if(this.notebookControl_.ActivePage == null)
                {
                    return false;
                }

                // Back is allowed on every selectable page but the first.
                return this.notebookControl_.ActivePage.SelectableIndex > 0;
            }
        }

        /// <summary>
        /// Indicates if a forward action is currently allowed based on the state of the wizard.
        /// </summary>
        public bool CanGoForward
        {
            get
            {
                if(this.notebookControl_.ActivePage == null)
                {
                    return false;
                }


                int idx = notebookControl_.ActivePage.SelectableIndex;
                // Forward is allowed on every selectable page but the last: with 4 selectable
                // pages, indexes 0 to 2 give true and 3 gives false. A page outside the selectable
                // list gives -1 and false.
                return (idx >= 0) && (idx < this.notebookControl_.SelectablePages.Count - 1);
            }
        }

        /// <summary>
        /// The chunky tabs color scheme
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Category("Chunky tabs")]
        public ChunkTabsColorScheme ChunkyTabsColorScheme
        {
            get
            {
                return this.chunkyTabs_.ColorScheme;
            }
            set
            {
                this.chunkyTabs_.ColorScheme = value;
            }
        }

        /// <summary>
        /// Set by <see cref="Helper.GlassHelper.ExtendGlass"/> when the form's frame is extended
        /// behind the chunky tabs; GlassForm is that form.
        /// </summary>
        [Browsable(false)]
        public bool GlassMode { get; set; }

        [Browsable(false)]
        public Form GlassForm { get; set; }

        /// <summary>
        /// The width of the chunky tabs
        /// </summary>
        [Category("Chunky tabs")]
        public int ChunkyTabsWidth
        {
            get
            {
                return this.chunkyTabs_.Width;
            }
            set
            {
                this.chunkyTabs_.Width = value;
                this.DoLayout();
            }
        }

        /// <summary>
        /// Whether the extra button is currently toggled down
        /// </summary>
        [Description("Whether the extra button is currently toggled down")]
        [Category("Chunky tabs")]
        public bool ExtraButtonDown
        {
            get
            {
                return this.chunkyTabs_.ExtraButtonDown;
            }
            set
            {
                this.chunkyTabs_.ExtraButtonDown = value;
            }
        }

        /// <summary>
        /// The button text for the extra button
        /// </summary>
        [Category("Chunky tabs")]
        public string ExtraButtonText
        {
            get
            {
                return this.chunkyTabs_.ExtraButtonText;
            }
            set
            {
                this.chunkyTabs_.ExtraButtonText = value;
            }
        }

        /// <summary>
        /// Button properties for the finish button
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Buttons")]
        [Browsable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ButtonProperties FinishButtonProperties { private set; get; }

        /// <summary>
        /// The controls font
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new Font Font
        {
            get
            {
                return base.Font;
            }
            set
            {
                base.Font = value;
            }
        }

        /// <summary>
        /// Whether the chunky tabs are in minimum mode
        /// </summary>
        [Category("Chunky tabs")]
        public bool MinimumMode
        {
            get
            {
                return this.chunkyTabs_.MinimumMode;
            }
            set
            {
                this.chunkyTabs_.MinimumMode = value;
            }
        }

        /// <summary>
        /// Whether the chunky tabs can go into minimum mode
        /// </summary>
        public bool MinimumModeEnabled
        {
            get
            {
                return this.chunkyTabs_.MinimumModeEnabled;
            }
            set
            {
                this.chunkyTabs_.MinimumModeEnabled = value;
            }
        }

        /// <summary>
        /// The minimum height of the chunky tabs non-minimum tabs
        /// </summary>
        [Category("Chunky tabs")]
        public int MinTabHeight
        {
            get
            {
                return this.chunkyTabs_.MinTabHeight;
            }
            set
            {
                this.chunkyTabs_.MinTabHeight = value;
            }
        }

        /// <summary>
        /// Button properties for the next button
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Buttons")]
        [Browsable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ButtonProperties NextButtonProperties { private set; get; }

        /// <summary>
        /// Padding around the edge of the wizard pages
        /// </summary>
        [Category("Layout")]
        public Padding PageMargin
        {
            get
            {
                return this._pageMargin;
            }
            set
            {
                this._pageMargin = value;
                this.DoLayout();
            }
        }

        /// <summary>
        /// Shows chunky tabs and a splitter border
        /// </summary>
        [Category("Chunky tabs")]
        public bool ShowChunkyTabs
        {
            get
            {
                return this.chunkyTabs_.Visible;
            }
            set
            {
                this.chunkyTabs_.Visible = value;
                this.DoLayout();
            }
        }

        /// <summary>
        /// Show the extra button area of the chunky tabs
        /// </summary>
        [Category("Chunky tabs")]
        public bool ShowExtraButton
        {
            get
            {
                return this.chunkyTabs_.ShowExtraButton;
            }
            set
            {
                this.chunkyTabs_.ShowExtraButton = value;
            }
        }

        /// <summary>
        /// Show the line numbers of the chunky tabs
        /// </summary>
        [Category("Chunky tabs")]
        public bool ShowNumbers
        {
            get
            {
                return this.chunkyTabs_.ShowNumbers;
            }
            set
            {
                this.chunkyTabs_.ShowNumbers = value;
            }
        }

        /// <summary>
        /// Show the fade out of the chunky tabs
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "FadeOut", Justification = "Clearer as is.")]
        [Category("Chunky tabs")]
        public bool ShowTabFadeOut
        {
            get
            {
                return this.chunkyTabs_.ShowTabFadeOut;
            }
            set
            {
                this.chunkyTabs_.ShowTabFadeOut = value;
            }
        }

        /// <summary>
        /// Show the notch trail of the chunky tabs
        /// </summary>
        [Category("Chunky tabs")]
        public bool ShowTrail
        {
            get
            {
                return this.chunkyTabs_.ShowTrail;
            }
            set
            {
                this.chunkyTabs_.ShowTrail = value;
            }
        }

        /// <summary>
        /// The chunky tabs fade out width
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "FadeOut", Justification = "Clearer as is.")]
        [Category("Chunky tabs")]
        public int TabFadeOutWidth
        {
            get
            {
                return this.chunkyTabs_.TabFadeOutWidth;
            }
            set
            {
                this.chunkyTabs_.TabFadeOutWidth = value;
                this.DoLayout();
            }
        }

        /// <summary>
        /// Indicates if the chunky tabs can be clicked
        /// </summary>
        [Category("Chunky tabs")]
        public bool TabsAreClickable
        {
            get
            {
                return this.chunkyTabs_.TabsAreClickable;
            }
            set
            {
                this.chunkyTabs_.TabsAreClickable = value;
            }
        }

        /// <summary>
        /// Indicates if the chunky tabs fill the control (if tabs are in minimum mode)
        /// </summary>
        [Category("Chunky tabs")]
        public bool TabsFillControl
        {
            get
            {
                return this.chunkyTabs_.TabsFillControl;
            }
            set
            {
                this.chunkyTabs_.TabsFillControl = value;
            }
        }

        /// <summary>
        /// The chunky tabs trail width
        /// </summary>
        [Category("Chunky tabs")]
        public int TrailWidth
        {
            get
            {
                return this.chunkyTabs_.TrailWidth;
            }
            set
            {
                this.chunkyTabs_.TrailWidth = value;
            }
        }

        /// <summary>
        /// The collection of wizard pages managed by this control.
        /// You cannot rearrange or set new collections to the exposed property. Can use RemoveAt method and Insert method.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Category("Wizard")]
        public EventableCollection<NotebookPage> WizardPages
        {
            get
            {
                return this.notebookControl_.Pages;
            }
        }

        /// <summary>
        /// Moves to the next wizard page
        /// </summary>
        public void NextWizardPage()
        {
            this.notebookControl_.NextPage();
        }

        /// <summary>
        /// Moves to the previous wizard page
        /// </summary>
        public void PreviousWizardPage()
        {
            this.notebookControl_.PreviousPage();
        }

        /// <summary>
        /// Handles being notified of a mouse being down over the chunky tabs
        /// </summary>
        /// <param name="point"></param>
        internal void InternalMouseDown(Point point)
        {
            // The point is tested against the tabs' own client rectangle, so it must already be in
            // the tabs' coordinates; points outside are ignored.
            if(this.chunkyTabs_.ClientRectangle.Contains(point))
            {
                this.chunkyTabs_.InternalMouseDown(point);
            }
        }

        /// <summary>
        /// Reacts to visibility changes
        /// </summary>
        /// <param name="e"></param>
        protected override void OnVisibleChanged(EventArgs e)
        {
            // Layout runs before the base call, so handlers of VisibleChanged see child controls
            // already placed.
            this.DoLayout();
            if(this.Visible)
            {
                this.OnShown();
            }
            base.OnVisibleChanged(e);
        }

        private void BackBtnClick(object sender, System.EventArgs e)
        {
            // A subscriber to BackButtonClicked replaces the default behaviour completely, so the
            // page does not change unless the handler navigates itself.
            if(this.BackButtonClicked != null)
            {
                this.BackButtonClicked(this, e);
            }
            else
            {
                // Recorded before navigating so the changing event can report where this
                // navigation began.
                this._activePageAtStartOfNavigation = this.notebookControl_.ActivePage;
                this.notebookControl_.PreviousPage();
            }
        }

        private void BottomHighlightPanelPaint(object sender, PaintEventArgs e)
        {
            using(LinearGradientBrush lgBrush = new LinearGradientBrush(this.bottomHighlightPanel_.ClientRectangle, Color.DimGray, Color.WhiteSmoke, LinearGradientMode.Vertical))
            {
                e.Graphics.FillRectangle(lgBrush, bottomHighlightPanel_.ClientRectangle);
            }
        }

        private void CancelBtnClick(object sender, System.EventArgs e)
        {
            this.CancelButtonClicked.Raise(this);
            // Note: the caller is responsible for what "cancel" might mean
        }
        
        private void CheckButtonsEnabledState()
        {
            if (_automaticButtonDisabling)
            {
                
            ReviewButtonEnabledState();
            }
        }

        void ChunkyTabsActiveTabChanged(object sender, Events.ActiveChunkyTabChangeEventArgs e)
        {
            // keep the notebook control's active page property in sync with the chunky tab active property
            if(e.Tab != null)
            {
                int activeWizardPageIndex = this.ActiveWizardPageIndex;
                // IndexOf returns -1 when the tab is not among the visible tabs.
                int idxOfSelectedTab = this.chunkyTabs_.VisibleTabs.IndexOf(e.Tab);

                if(activeWizardPageIndex != idxOfSelectedTab)
                {
                    // not in sync
                    this.ActiveWizardPageIndex = idxOfSelectedTab;
                }
            }
        }

        void ChunkyTabsBeforeActiveTabChange(object sender, Events.ActiveTabChangingEventArgs e)
        {
            // This event happens before the active chunky tab changes

            // if the notebook is the thing that caused the active chunky tab change, then let the direction of control flow continue on
            if(this._notebookChangingPage)
            {
                e.Allow = true;
                return;
            }

            // since the chunky tabs are not allowed to manage their own state, then cancel the active chunky tab change
            e.Allow = false;

            // since the chunky tabs asked for a change, and the notebook is allowed to change pages, then change the notebook active
            // page as to keep the chunky tabs in sync
            this.ActiveWizardPageIndex  = this.chunkyTabs_.VisibleTabs.IndexOf(e.NewTab);
        }

        void ChunkyTabsExtraButtonDownChanged(object sender, System.EventArgs e)
        {
            this.ExtraButtonDownChanged.Raise(this);
        }

        void ChunkyTabsMinimumModeChanged(object sender, System.EventArgs e)
        {
            this.DoLayout();
            this.MinimumModeChanged.Raise(this);
        }

        /// <summary>
        /// Layout the child controls
        /// </summary>
        void DoLayout()
        {
            int tabsWidth = 0;
            // Hidden tabs take no width, so the pages move to the left edge.
            if(this.chunkyTabs_.Visible)
            {
                tabsWidth = this.chunkyTabs_.Width;
            }

            // With tabs 150 wide, margins of 16 and a client area of 600 by 400 with a 50 high
            // bottom panel, the pages sit at 166,16 and get 418 by 318.
            this.notebookControl_.Top = this._pageMargin.Top;
            this.notebookControl_.Left = tabsWidth + this._pageMargin.Left;
            this.notebookControl_.Width = this.ClientSize.Width - (this._pageMargin.Left + this._pageMargin.Right + tabsWidth);
            this.notebookControl_.Height = this.ClientSize.Height - (this._pageMargin.Bottom + this._pageMargin.Top + this.bottomPanel_.Height);
        }
        private void FinishBtnClick(object sender, System.EventArgs e)
        {
            this.FinishWizard();
        }
private void FinishWizard()
{
    int slectablePageCollCount = notebookControl_.SelectablePages.Count;

    // With 4 selectable pages idx ends at 4, one past the last selectable index 3.
    int idx = slectablePageCollCount;

    idx -=  1;
    idx +=  1;

    this.ActiveWizardPageIndex = idx;

    // Finished is raised only if the notebook reports index -1 after the request; if a handler
    // refused the move, a page stays active and Finished is not raised.
    if(this.ActiveWizardPageIndex == -1)
    {

        this.Finished.Raise(this, new EventArgs());
    }
}

        private void FlowLayoutPanel1Paint(object sender, PaintEventArgs e)
        {
            using(LinearGradientBrush lgBrush = new LinearGradientBrush(this.flowLayoutPanel1.ClientRectangle, Color.WhiteSmoke, Color.White, LinearGradientMode.Vertical))
            {
                e.Graphics.FillRectangle(lgBrush, flowLayoutPanel1.ClientRectangle);
            }
        }

        private void NextBtnClick(object sender, System.EventArgs e)
        {
            // A subscriber to NextButtonClicked replaces the default move to the next page.
            if(this.NextButtonClicked != null)
            {
                this.NextButtonClicked(this, e);
            }
            else
            {
                this._activePageAtStartOfNavigation = this.notebookControl_.ActivePage;
                this.notebookControl_.NextPage();
            }
        }

        void NotebookControlActivePageChanged(object sender, Events.NotebookActivePageChangedEventArgs e)
        {
            try
            {
                // The flag stays set while the new tab is selected, so
                // ChunkyTabsBeforeActiveTabChange lets that selection through; finally clears it
                // on the early return and on exceptions too.
                _notebookChangingPage = true;


                this.CheckButtonsEnabledState();

                // With no active page, no tab stays highlighted and ActivePageChanged is not
                // raised.
                if(e.NewPage == null)
                {
                    if(this.chunkyTabs_.SelectedTab != null)
                    {
                        this.chunkyTabs_.SelectedTab.Selected = false;
                    }
                    return;
                }

                // Tabs are inserted at the same index as their pages, so a position in Pages,
                // which counts unselectable pages too, also addresses the matching tab.
                int newPageIndex = this.notebookControl_.Pages.IndexOf(e.NewPage);
                ChunkyTab newPageTab = this.chunkyTabs_.Tabs[newPageIndex];
                newPageTab.Selected = true;

                this.ActivePageChanged.Raise(this, new Events.WizardActivePageChangedEventArgs(e.OldPage, e.NewPage));
            }
finally
            {
                _notebookChangingPage = false;
            }
        }

        void NotebookControlBeforeActivePageChange(object sender, Events.NotebookActivePageChangingEventArgs e)
        {
            // wrap the notebook control's .ActivePageChanging and turn it into a wizard-based behavior event

            if(this.ActivePageChanging != null)
            {
                // calculate the movement direction
                int currIndex = this.notebookControl_.PageIndex(e.CurrentPage);
                int newIndex = this.notebookControl_.PageIndex(e.NewPage);
                // A missing new page gets an index past the last page, so moving to nothing always
                // counts as Forwards.
                if(newIndex == -1)
                {
                    // moving to nothing... ?!
                    newIndex = this.notebookControl_.Pages.Count;
                }


                // determine direction
                WizardPageChangeDirection direction = (currIndex > newIndex) ? WizardPageChangeDirection.Backward : WizardPageChangeDirection.Forward;

                // The start page lets a handler tell a multi-step jump from a single step, since
                // CurrentPage changes at every step of the walk.
                WizardActivePageChangingEventArgs args = new WizardActivePageChangingEventArgs(e.CurrentPage, e.NewPage, _activePageAtStartOfNavigation, direction);
                this.ActivePageChanging(this, args);

                // honor the result from the event, the caller might disallow a change in active page
                e.Allow = args.Allow;
            }

            // Finishing is asked only when the move leaves no active page and nothing has refused
            // it yet; a refusal there blocks the move as well.
            if(e.NewPage == null)
            {
                // moving to null... ?!
                if(e.Allow)
                {
                    if(this.Finishing != null)
                    {
                        var newArgs = new GarbeNix.UI.Events.ChangingEventArgs();
                        this.Finishing(this, newArgs);
                        if(newArgs.Allow == false)
                        {
                            e.Allow = false;
                        }
                    }
                }
            }
        }

        void NotebookControlPageAdded(object sender, Events.PageEventArgs e)
        {
            // insert a chunky tab

            ChunkyTab tab = new ChunkyTab(e.Page.Title, e.Page.Description)
            {
                Visible = e.Page.Selectable
            };

            // The tab goes in at the page's own index, keeping tabs and pages
            // position-for-position alike; later lookups by e.Index rely on this.
            this.chunkyTabs_.InsertTab(e.Index, tab);

            CheckButtonsEnabledState();
        }

        void NotebookControlPageChanged(object sender, Events.PageEventArgs e)
        {
            // update the corresponding chunky tab as well

            ChunkyTab tab = this.chunkyTabs_.Tabs[e.Index];

            tab.Caption = e.Page.Title;
            tab.SubCaption = e.Page.Description;
            // Tab visibility follows Selectable, which keeps VisibleTabs lined up with
            // SelectablePages.
            tab.Visible = e.Page.Selectable;
        }

        void NotebookControlPageRemoved(object sender, Events.PageEventArgs e)
        {
            // sync the chunky tabs to match the notebook control pages

            this.chunkyTabs_.RemoveTab(chunkyTabs_.Tabs[e.Index]);

            CheckButtonsEnabledState();
        }

        /// <summary>
        /// Only the tabs are cleared here; the buttons keep their previous enabled state.
        /// </summary>
        void NotebookControlPagesCleared(object sender, System.EventArgs e)
        {
            // keep notebook and chunky tabs in sync

            this.chunkyTabs_.ClearTabs();
        }

        void OnShown()
        {
            if(this._shown)
            {
                return;
            }

            // The flag makes any work here run only the first time the control becomes visible.
            this._shown = true;
        }

        void ReviewButtonEnabledState()
        {
            // disable any buttons that need to be disabled according to the
            // state of the wizard control

            this.BackButtonProperties.InternallyEnabled = this.CanGoBack;
            // Both values are read from the current active page, so they must be refreshed after
            // every page change, add or remove.
            this.NextButtonProperties.InternallyEnabled = this.CanGoForward;
        }

        private void WizardControlResize(object sender, System.EventArgs e)
        {
            this.DoLayout();
        }
    }
}
