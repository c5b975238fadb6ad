/*
 * Draws and drives a vertical strip of wizard-style tabs that it paints itself. Tabs enter and
 * leave through the internal AddTab, InsertTab and RemoveTab calls. Each non-minimum paint lays
 * out the visible tabs top to bottom below the mode button and caches their rectangles in _rects.
 * It then draws the unselected tab backgrounds, and draws the selected one last so its shadow and
 * curved join to the right edge lie on top. The mouse handlers hit-test against those cached
 * rectangles, so hover, press and click tracking use the geometry of the most recent paint. Next
 * and Back set Selected on a neighbouring visible tab, the SelectedTab setter moves the selection
 * with a vetoable changing event, and minimum mode shrinks the control to a narrow bar holding the
 * mode button and an optional rotated extra button.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using NotebookDesigners;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Events;
using GarbeNix.UI.Helper;
using Timer = System.Windows.Forms.Timer;

namespace GarbeNix.UI.Wizard
{
    /// <summary>
    /// _tabs is the only list of tabs the control keeps; VisibleTabs is recomputed from it on every
    /// access, so every index used in this class is a position among visible tabs, not in _tabs.
    /// </summary>
    public class ChunkyTabControl : Control
    {
        /// <summary>
        /// Inner padding passed to each tab's size calculation and paint call.
        /// </summary>
        private const int ButtonPadding = 6;
        /// <summary>
        /// Vertical gap between the bottom of the mode button and the top of the extra button.
        /// </summary>
        private const int ButtonSpacing = 16;
        /// <summary>
        /// Point size of the bold font used to draw the extra button's text; ExtraButtonSize
        /// measures with the literal 9, so the two must change together.
        /// </summary>
        private const int ExtraButtonTextSize = 9;
        /// <summary>
        /// Every tab, visible or not, in display order; exposed read-only through Tabs.
        /// </summary>
        private readonly Collection<ChunkyTab> _tabs;
        private bool _changeModeButtonHovered;
        private int _breadCrumbTrailWidth = 8;
        private Padding _changeModeButtonMargin = new Padding(4, 4, 2, 4);
        private ChunkTabsColorScheme _colorScheme = new ChunkyTabsDefaultColorScheme();
        private IContainer _componentContainer;
        /// <summary>
        /// Tab under the pointer when a button was pressed; cleared on mouse up and when that tab
        /// is removed, and passed to tab painting as the pressed state.
        /// </summary>
        private ChunkyTab _down;
        private bool _extraButtonDown;
        private Padding _extraButtonsMargin = new Padding(4);
        private Padding _extraButtonsPadding = new Padding(2);
        private string _extraButtonText = "extra button";
        private bool _extraButtonHovered;
        /// <summary>
        /// Drives FadeTimerTick; it is owned by _componentContainer, which disposes it.
        /// </summary>
        private Timer _mouseTimer;
        private bool _minimumMode;
        private bool _minimumModeEnabled = true;
        private int _minTabHeight;
        private bool _moving;
        /// <summary>
        /// Control width saved when minimum mode is entered and restored when it is left.
        /// </summary>
        private int _normalWidth = 150;
        private ChunkyTab _selectedTab;
        private bool _renderNumbers = true;
        /// <summary>
        /// One rectangle per visible tab, in visible order, rebuilt by LayoutTabRects during each
        /// non-minimum paint; GetTab and GetTabRect read it between paints, so it reflects the tabs
        /// as they were at the last paint.
        /// </summary>
        private readonly List<Rectangle> _rects = new List<Rectangle>();
        private bool _showBreadcrumbTrail;
        private bool _showExtraBtn;
        private bool _showTabFade = true;
        private int _tabFadeWidth = 12;
        private bool _tabsAreClickable = true;
        private ChunkyTab _tabUnderMouse;
        private bool _tabsFillControl;

        /// <summary>
        /// DoubleBuffered is set so the full repaint of background, gradients and shadows does not
        /// flicker; InitializeComponent runs first and leaves the timer enabled.
        /// </summary>
        public ChunkyTabControl()
        {
            InitializeComponent();
            TabStop = false;
            DoubleBuffered = true;
            _tabs = new Collection<ChunkyTab>();
        }

        /// <summary>
        /// Raised after the selection has changed, carrying the new tab, which may be null.
        /// </summary>
        public event EventHandler<ActiveChunkyTabChangeEventArgs> ActiveTabChanged;

        /// <summary>
        /// Raised before a selection change; a handler that clears Allow on the args cancels the
        /// change.
        /// </summary>
        public event EventHandler<ActiveTabChangingEventArgs> ActiveTabChanging;

        public event EventHandler<EventArgs> ExtraButtonDownChanged;

        public event EventHandler<EventArgs> MinimumModeChanged;

        /// <summary>
        /// Reports whether Back would succeed by running the same checks and turning their
        /// InvalidOperationException into false.
        /// </summary>
        public bool BackAvailable
        {
            get
            {
                try
                {
                    CheckBackAvailable();
                    return true;
                }
                catch (InvalidOperationException)
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// 	Allows the colour scheme of the chunky tabs control to be changed
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Description("Allows the colour scheme of the chunky tabs control to be changed")]
        [Category("Appearance")]
        public ChunkTabsColorScheme ColorScheme
        {
            get
            {
                return _colorScheme;
            }
            set
            {
                _colorScheme = value;
                Invalidate();
            }
        }

        /// <summary>
        /// 	Whether the extra button is currently toggled down
        /// </summary>
        [Description("Whether the extra button is currently toggled down")]
        [Category("Extra button")]
        public bool ExtraButtonDown
        {
            get
            {
                return _extraButtonDown;
            }
            set
            {
                // Only a real change repaints the button area and raises ExtraButtonDownChanged,
                // so assigning the current value does nothing.
                if (value != _extraButtonDown)
                {
                    _extraButtonDown = value;
                    Invalidate(ExtraButtonRect); // only need to update the button 
                    ExtraButtonDownChanged.Raise(this);
                }
            }
        }

        [Category("Extra button")]
        public string ExtraButtonText
        {
            get
            {
                return _extraButtonText;
            }
            set
            {
                _extraButtonText = value;
                Invalidate();
            }
        }

        /// <summary>
        /// 	Whether the tabs are in minimum mode.
        /// </summary>
        [Category("Appearance")]
        [Description("Whether the tabs are in minimum mode.")]
        public bool MinimumMode
        {
            get
            {
                return _minimumMode;
            }
            set
            {
                // The width is saved on entering and restored on leaving before DoLayout runs, so
                // DoLayout's narrow width never overwrites the saved one. DoLayout runs even when
                // the value is unchanged, but MinimumModeChanged fires only on an actual change.
                var fromValue = _minimumMode;
                _minimumMode = value;
                if (!fromValue & value)
                {
                    _normalWidth = Width;
                }
                if (fromValue && !value)
                {
                    Width = _normalWidth;
                }
                DoLayout();
                if (fromValue != _minimumMode)
                {
                    MinimumModeChanged.Raise(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Controls whether the mode button is drawn, whether a click on it toggles minimum mode
        /// and whether it shows the hand cursor; it does not change MinimumMode itself.
        /// </summary>
        public bool MinimumModeEnabled
        {
            get
            {
                return _minimumModeEnabled;
            }
            set
            {
                _minimumModeEnabled = value;
                Invalidate();
            }
        }

        /// <summary>
        /// 	The minimum height of the tabs if not constrained by the control's height
        /// </summary>
        [Category("Layout")]
        [Description("The minimum height of the tabs if not constrained by the control's height")]
        public int MinTabHeight
        {
            get
            {
                return _minTabHeight;
            }
            set
            {
                _minTabHeight = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Reports whether Next would succeed by running CheckNextAvailable and turning its
        /// InvalidOperationException into false.
        /// </summary>
        public bool NextAvailable
        {
            get
            {
                try
                {
                    CheckNextAvailable();
                    return true;
                }
                catch (InvalidOperationException)
                {
                    return false;
                }
            }
        }

        #region Properties

        /// <summary>
        /// The setter is the path that raises the changing and changed events; ClearTabs and
        /// RemoveTab reset the field directly without them.
        /// </summary>
        public ChunkyTab SelectedTab
        {
            get
            {
                return _selectedTab;
            }
            set
            {
                // Assigning the tab that is already selected is a no-op, so no events fire.
                if (value == _selectedTab)
                {
                    return;
                }
                // The veto is consulted only when a handler is attached; with none, every change
                // goes through.
                if (ActiveTabChanging != null)
                {
                    var args = new ActiveTabChangingEventArgs(_selectedTab, value);
                    ActiveTabChanging(this, args);
                    if (!args.Allow)
                    {
                        return;
                    }
                }

                // Both the old and the new tab are invalidated so each redraws in its new state;
                // either side may be null.
                var oldTab = _selectedTab;
                _selectedTab = value;

                //Update the tabs, the old one and the new one.
                if (oldTab != null)
                {
                    oldTab.Invalidate();
                }
                if (_selectedTab != null)
                {
                    _selectedTab.Invalidate();
                }
                // Raised after the field is updated, so handlers reading SelectedTab see the new
                // tab.
                ActiveTabChanged.Raise(this, new ActiveChunkyTabChangeEventArgs(_selectedTab));
            }
        }

        /// <summary>
        /// 	Whether the extra button is currently shown.
        /// </summary>
        [Category("Extra button")]
        public bool ShowExtraButton
        {
            get
            {
                return _showExtraBtn;
            }
            set
            {
                _showExtraBtn = value;
                Invalidate();
            }
        }

        /// <summary>
        /// 	Whether small numbers should appear at the top of each chunky tab
        /// </summary>
        [Description("Whether small numbers should appear at the top of each chunky tab")]
        [Category("Appearance")]
        public bool ShowNumbers
        {
            get
            {
                return _renderNumbers;
            }
            set
            {
                _renderNumbers = value;
                Invalidate();
            }
        }

        /// <summary>
        /// 	If the selected tab colour smoothly fades into that notebook page's control colour
        /// </summary>
        [Description("If the selected tab colour smoothly fades into that notebook page's control colour")]
        [Category("Appearance")]
        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "FadeOut", Justification = "Clearer as is.")]
        public bool ShowTabFadeOut
        {
            get
            {
                return _showTabFade;
            }
            set
            {
                _showTabFade = value;
                Invalidate();
            }
        }

        /// <summary>
        /// 	If a trail graphic is shown down the left hand side of the tabs
        /// </summary>
        [Description("If a trail graphic is shown down the left hand side of the tabs")]
        [Category("Appearance")]
        public bool ShowTrail
        {
            get
            {
                return _showBreadcrumbTrail;
            }
            set
            {
                _showBreadcrumbTrail = value;
                Invalidate();
            }
        }

        /// <summary>
        /// 	The width (in pixels) of the tab fade out
        /// </summary>
        [Category("Appearance")]
        [Description("The width (in pixels) of the tab fade out")]
        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "FadeOut", Justification = "Clearer as is.")]
        public int TabFadeOutWidth
        {
            get
            {
                return _tabFadeWidth;
            }
            set
            {
                _tabFadeWidth = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Wraps the live list rather than copying it, so the view reflects later adds and removes
        /// but cannot make them.
        /// </summary>
        public ReadOnlyCollection<ChunkyTab> Tabs
        {
            get
            {
                return new ReadOnlyCollection<ChunkyTab>(_tabs);
            }
        }

        /// <summary>
        /// 	Whether clicking on the tabs has any effect. Also controls whether the tabs change colour on hover.
        /// </summary>
        [Description("Whether clicking on the tabs has any effect. Also controls whether the tabs change colour on hover.")]
        [Category("Behavior")]
        public bool TabsAreClickable
        {
            // The getter returns the combined TabsClickable value, so it reads false in minimum
            // mode even when the stored flag is true.
            get
            {
                return TabsClickable;
            }
            set
            {
                _tabsAreClickable = value;
                Invalidate();
            }
        }

        /// <summary>
        /// 	Whether all the controls space should be used to display the tabs
        /// </summary>
        [Description("Whether all the controls space should be used to display the tabs")]
        [Category("Layout")]
        public bool TabsFillControl
        {
            get
            {
                return _tabsFillControl;
            }
            set
            {
                _tabsFillControl = value;
                Invalidate();
            }
        }

        /// <summary>
        /// 	The width (in pixels) of the trail width (if shown)
        /// </summary>
        [Description("The width (in pixels) of the trail width (if shown)")]
        [Category("Appearance")]
        public int TrailWidth
        {
            get
            {
                return _breadCrumbTrailWidth;
            }
            set
            {
                _breadCrumbTrailWidth = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Builds a fresh snapshot, filtered by each tab's Visible flag, on every access; OnPaint
        /// and LayoutTabRects take one snapshot and reuse it.
        /// </summary>
        public ReadOnlyCollection<ChunkyTab> VisibleTabs
        {
            get
            {
                var tabsRemoved = new Collection<ChunkyTab>();
                foreach (var tab in _tabs.Where(tab => tab.Visible))
                {
                    tabsRemoved.Add(tab);
                }
                return new ReadOnlyCollection<ChunkyTab>(tabsRemoved);
            }
        }

        #endregion

        /// <summary>
        /// Sealed so that setting it in the constructor cannot run a subclass override.
        /// </summary>
        protected sealed override bool DoubleBuffered
        {
            get
            {
                return base.DoubleBuffered;
            }
            set
            {
                base.DoubleBuffered = value;
            }
        }

        /// <summary>
        /// Animation is off in terminal server (remote desktop) sessions; the flag is passed to
        /// each tab on every timer tick.
        /// </summary>
        private static bool Animate
        {
            get
            {
                return !SystemInformation.TerminalServerSession;
            }
        }

        /// <summary>
        /// Effective trail width: zero when the trail is hidden, so layout arithmetic can always
        /// subtract it.
        /// </summary>
        private int BreadCrumbTrailWidth
        {
            get
            {
                return _showBreadcrumbTrail ? _breadCrumbTrailWidth : 0;
            }
        }

        /// <summary>
        /// In minimum mode the button sits at the top-left margin. Otherwise it is right-aligned
        /// with _tabFadeWidth of space left at the right edge, using the same top margin.
        /// </summary>
        private Rectangle ChangeModeButtonRect
        {
            get
            {
                if (_minimumMode)
                {
                    return new Rectangle(_changeModeButtonMargin.Left, _changeModeButtonMargin.Top, ChangeModeButtonSize.Width, ChangeModeButtonSize.Height);
                }
                else
                {
                    return new Rectangle(ClientSize.Width - ChangeModeButtonSize.Width - _tabFadeWidth, _changeModeButtonMargin.Top, ChangeModeButtonSize.Width, ChangeModeButtonSize.Height);
                }
            }
        }

        /// <summary>
        /// The button size is the expand image's size grown by the padding; with the default
        /// 2-pixel padding on every side, each dimension gains 4.
        /// </summary>
        private Size ChangeModeButtonSize
        {
            get
            {
                var size = Properties.ImageResources._17_x_17_x_16m___expand_left.Size;
                size.Width += _extraButtonsPadding.Vertical;
                size.Height += _extraButtonsPadding.Horizontal;
                return size;
            }
        }

        private bool ExtraButtonHovered
        {
            get
            {
                return _extraButtonHovered;
            }
            set
            {
                if (value != _extraButtonHovered)
                {
                    _extraButtonHovered = value;
                    Invalidate(ExtraButtonRect);
                }
            }
        }

        /// <summary>
        /// Placed at the left margin (4) and ButtonSpacing (16) below the mode button, so its
        /// position follows the mode button's rect.
        /// </summary>
        private Rectangle ExtraButtonRect
        {
            get
            {
                var buttonRect = ChangeModeButtonRect;
                return new Rectangle(_extraButtonsMargin.Left, buttonRect.Bottom + ButtonSpacing, ExtraButtonSize.Width, ExtraButtonSize.Height);
            }
        }

        /// <summary>
        /// Measures the text with a temporary Graphics on every call, so each paint, hover and
        /// click that uses ExtraButtonRect measures again.
        /// </summary>
        private Size ExtraButtonSize
        {
            get
            {
                Size size;
                using (var font = new Font(Font.FontFamily, 9, FontStyle.Bold))
                using (var grphc = CreateGraphics())
                {
                    size = TextRenderer.MeasureText(grphc, _extraButtonText, font, new Size(0, 0));
                }
                // Width and height swap because the text is drawn rotated by 90 degrees; for
                // example, text measuring 80 by 15 gives a 19 by 84 button after the 2-pixel
                // padding.
                var height = size.Width;
                size.Width = size.Height;
                size.Height = height;
                size.Width += _extraButtonsPadding.Horizontal;
                size.Height += _extraButtonsPadding.Vertical;
                return size;
            }
        }

        /// <summary>
        /// The extra button exists only in minimum mode, and there only when ShowExtraButton is
        /// set.
        /// </summary>
        private bool IsExtraBtnVisible
        {
            get
            {
                return _showExtraBtn && _minimumMode;
            }
        }

        /// <summary>
        /// Width of the narrow bar: the mode button width plus the wider of the two horizontal
        /// margins. By default those are 6 for the mode button and 8 for the extra buttons, so 8 is
        /// added.
        /// </summary>
        private int MinimumModeWidth
        {
            get
            {
                return ChangeModeButtonSize.Width + Math.Max(_changeModeButtonMargin.Horizontal, _extraButtonsMargin.Horizontal);
            }
        }

        private int TabFadeWidth
        {
            get
            {
                return _showTabFade ? _tabFadeWidth : 0;
            }
        }

        /// <summary>
        /// Tabs react to the mouse only outside minimum mode, where they are laid out.
        /// </summary>
        private bool TabsClickable
        {
            get
            {
                return !_minimumMode && _tabsAreClickable;
            }
        }

        /// <summary>
        /// Tabs start below the mode button and its top and bottom margins, 4 + 4 by default.
        /// </summary>
        private int TabsTop
        {
            get
            {
                return ChangeModeButtonSize.Height + _changeModeButtonMargin.Vertical;
            }
        }

        #region methods

        /// <summary>
        /// Validates first, which throws InvalidOperationException when there are no visible tabs
        /// or the previous tab is missing or disabled. With nothing selected it picks the first
        /// visible tab instead of stepping back, and it selects through the tab's Selected property
        /// rather than SelectedTab.
        /// </summary>
        public void Back()
        {
            CheckBackAvailable();
            if (_selectedTab == null)
            {
                VisibleTabs[0].Selected = true;
                return;
            }
            var currentSelectedTabIndex = VisibleTabIndex(_selectedTab);
            currentSelectedTabIndex--;
            VisibleTabs[currentSelectedTabIndex].Selected = true;
        }

        /// <summary>
        /// The references into the list are cleared along with the list, so no hover, press or
        /// selection points at a removed tab. The selection is reset directly, so no changing or
        /// changed events are raised.
        /// </summary>
        public void ClearTabs()
        {
            _selectedTab = null;
            _tabUnderMouse = null;
            _down = null;
            _tabs.Clear();
            Invalidate();
        }

        /// <summary>
        /// Mirror of Back. A selected tab that is hidden gives index -1, so both the check and the
        /// step land on visible index 0.
        /// </summary>
        public void Next()
        {
            CheckNextAvailable();
            if (_selectedTab == null)
            {
                VisibleTabs[0].Selected = true;
                return;
            }
            var currentSelectedTabIndex = VisibleTabIndex(_selectedTab);
            currentSelectedTabIndex++;
            VisibleTabs[currentSelectedTabIndex].Selected = true;
        }

        /// <summary>
        /// Appends the tab, sets its Parent to this control and repaints; its rectangle exists only
        /// after the next paint rebuilds _rects.
        /// </summary>
        internal void AddTab(ChunkyTab tab)
        {
            _tabs.Add(tab);
            tab.Parent = this;
            Invalidate();
        }

        internal void InsertTab(int index, ChunkyTab tab)
        {
            _tabs.Insert(index, tab);
            tab.Parent = this;
            Invalidate();
        }

        /// <summary>
        /// Selects the first visible tab whose cached rectangle contains the point, and does
        /// nothing while the control is disabled or hidden. Unlike OnMouseClick it checks neither
        /// TabsClickable nor the tab's Enabled flag.
        /// </summary>
        internal void InternalMouseDown(Point point)
        {
            if (!Enabled || !Visible)
            {
                return;
            }
            foreach (var tab in VisibleTabs.Where(tab => GetTabRect(tab).Contains(point)))
            {
                tab.Selected = true;
                return;
            }
        }

        internal void InvalidateTab()
        {
            Invalidate();
        }

        /// <summary>
        /// Clears every reference the control holds to the tab, so later hover and paint code never
        /// touches it; as in ClearTabs, the selection is dropped without raising events.
        /// </summary>
        internal void RemoveTab(ChunkyTab tab)
        {
            _tabs.Remove(tab);
            tab.Parent = null;
            if (_selectedTab == tab)
            {
                _selectedTab = null;
            }
            if (_tabUnderMouse == tab)
            {
                _tabUnderMouse = null;
            }
            if (_down == tab)
            {
                _down = null;
            }
            Invalidate();
        }

        #endregion

        #region events

        /// <summary>
        /// The container owns the timer, so disposing it also disposes the timer.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && _componentContainer != null)
            {
                _componentContainer.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The timer starts enabled at 50 ms; OnMouseMove re-enables it, and FadeTimerTick disables
        /// it once no visible tab reports Animating.
        /// </summary>
        [SuppressMessage("Microsoft.Mobility", "CA1601:DoNotUseTimersThatPreventPowerStateChanges", Justification = "Timer is only active when needed.")]
        private void InitializeComponent()
        {
            _componentContainer = new Container();
            _mouseTimer = new Timer(_componentContainer);
            SuspendLayout();
            //
            // _mouseTimer
            // 
            _mouseTimer.Enabled = true;
            _mouseTimer.Interval = 50;
            _mouseTimer.Tick += FadeTimerTick;
            ResumeLayout(false);
        }

        /// <summary>
        /// Select() takes focus first. Precedence is the mode button (only when enabled), then the
        /// extra button (only when visible), then tab selection. A click in the mode button's area
        /// while it is disabled falls through to the later checks, and a disabled tab is never
        /// selected.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "MouseEventArgs is never null according to R#.")]
        protected override void OnMouseClick(MouseEventArgs e)
        {
            Select();
            if (ChangeModeButtonRect.Contains(e.X, e.Y) && _minimumModeEnabled)
            {
                MinimumMode = !MinimumMode;
            }
            else if (IsExtraBtnVisible && ExtraButtonRect.Contains(e.X, e.Y))
            {
                ExtraButtonDown = !ExtraButtonDown;
            }
            else if (TabsClickable)
            {
                var tab = GetTab(new Point(e.X, e.Y));
                if (tab != null && tab.Enabled)
                {
                    SelectedTab = tab;
                }
            }
            base.OnMouseClick(e);
        }

        /// <summary>
        /// Records the pressed tab, which is null off the tabs. The previous pressed tab and the
        /// hovered tab are invalidated; the new pressed tab usually is the hovered one, which is
        /// how it repaints in its pressed state.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "MouseEventArgs is never null according to R#.")]
        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (TabsClickable)
            {
                var tab = GetTab(new Point(e.X, e.Y));
                if (tab != _down)
                {
                    var oldDown = _down;
                    _down = tab;
                    if (oldDown != null)
                    {
                        oldDown.Invalidate();
                    }
                    if (_tabUnderMouse != null)
                    {
                        _tabUnderMouse.Invalidate();
                    }
                }
            }

            base.OnMouseDown(e);
        }

        /// <summary>
        /// Drops the hover when the pointer leaves and repaints the tab that lost it.
        /// </summary>
        protected override void OnMouseLeave(EventArgs e)
        {
            var oldHoverTab = _tabUnderMouse;
            _tabUnderMouse = null;
            if (oldHoverTab != null)
            {
                oldHoverTab.Invalidate();
            }
            base.OnMouseLeave(e);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "MouseEventArgs is never null according to R#.")]
        protected override void OnMouseMove(MouseEventArgs e)
        {
            // Restarts the timer so the visible tabs get Review calls while the pointer moves.
            _mouseTimer.Enabled = true;

            // The hover state of both buttons is refreshed on every move; each setter repaints
            // only its own rect, and only on a change.
            SetChangeModeButtonHovered(ChangeModeButtonRect.Contains(e.X, e.Y));
            ExtraButtonHovered = IsExtraBtnVisible && ExtraButtonRect.Contains(e.X, e.Y);
            if (_changeModeButtonHovered && _minimumModeEnabled)
            {
                Cursor = Cursors.Hand;
            }
            else if (_extraButtonHovered)
            {
                Cursor = Cursors.Hand;
            }
            else if (TabsClickable)
            {
                var tabHover = GetTab(new Point(e.X, e.Y));

                // Only a change of hovered tab invalidates anything: the tab left and the tab
                // entered.
                if (!Equals(tabHover, _tabUnderMouse))
                {
                    var prevTabHover = _tabUnderMouse;
                        _tabUnderMouse = tabHover;
                    if (prevTabHover != null)
                    {
                        prevTabHover.Invalidate();
                    }
                    if (_tabUnderMouse != null)
                    {
                        _tabUnderMouse.Invalidate();
                    }
                }

                if (tabHover != null)
                {
                    // Disabled tabs show the No cursor so they read as unclickable.
                    Cursor = (@tabHover.Enabled) ? Cursors.Hand : Cursors.No;
                }
                else
                {
                    Cursor = Cursors.Default;
                }
            }
            else
            {
                Cursor = Cursors.Default;
            }

            // Unless a left-button drag is flagged in _moving, both the flag and mouse capture are
            // cleared.
            if (!_moving || e.Button != MouseButtons.Left)
            {
                _moving = false;
                Capture = false;
            }
            base.OnMouseMove(e);
        }

        /// <summary>
        /// A left release ends any drag and releases capture; the pressed tab is cleared and
        /// repainted only while tabs are clickable.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "MouseEventArgs is never null according to R#.")]
        protected override void OnMouseUp(MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                _moving = false;
                Capture = false;
            }

            if (TabsClickable)
            {
                var tab = _down;
                _down = null;
                if (tab != null)
                {
                    tab.Invalidate();
                }
            }
            base.OnMouseUp(e);
        }

        /// <summary>
        /// Paint order matters: background, trail, tab layout, fade strip, tab shapes, then the
        /// buttons on top. Tab rectangles are laid out here rather than on resize, so hit-testing
        /// uses the geometry of the latest paint.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "PaintEventArgs is never null according to R#.")]
        protected override void OnPaint(PaintEventArgs e)
        {
            // One snapshot of the visible tabs is reused for the whole paint so every step sees
            // the same order.
            var tabs = VisibleTabs;
            var backColour = _colorScheme.Background;

            var backRect = new Rectangle(0, 0, ClientSize.Width, ClientSize.Height);
            using (var backgroundBrush = new SolidBrush(backColour))
            {
                e.Graphics.FillRectangle(backgroundBrush, backRect);
            }

            //Trail
            if (!_minimumMode && _showBreadcrumbTrail)
            {
                // The trail is a fixed 42-pixel strip at the top-left, drawn only outside minimum
                // mode.
                var trailHeight = GetTrailHeight();
                var trailRect = new Rectangle(0, 0, BreadCrumbTrailWidth, trailHeight);
                if (trailHeight > 0)
                {
                    e.Graphics.FillWithDoubleGradient(_colorScheme.ButtonSelectedGradientBegin, _colorScheme.ButtonSelectedGradientMiddle, _colorScheme.ButtonSelectedGradientEnd, trailRect, 12, 12, LinearGradientMode.Vertical, false);
                }
            }

            //Fade out back to the controls original back colour
            var tabStart = BreadCrumbTrailWidth;
            // Example: width 150 with an 8-pixel trail and a 12-pixel fade gives tabs from x 8,
            // 130 wide, and a fade strip from x 138 to 150.
            var tabWidth = ClientSize.Width - (BreadCrumbTrailWidth + TabFadeWidth);
            var fadeStart = tabStart + tabWidth;

            if (!_minimumMode)
            {
                LayoutTabRects(e.Graphics, tabWidth);
            }

            if (TabFadeWidth > 0)
            {
                var fadeRect = new Rectangle(fadeStart, 0, TabFadeWidth, ClientSize.Height);
                // Blends from the scheme background into the control's own BackColor across the
                // fade strip.
                using (var fadeBrush = new LinearGradientBrush(new Point(fadeStart - 1, 0), new Point(fadeStart + _tabFadeWidth, 0), backColour, BackColor))
                {
                    e.Graphics.FillRectangle(fadeBrush, fadeRect);
                }
            }

            if (!_minimumMode)
            {
                PaintNonMinimumMode(e, tabs);
            }

            // The mode button is drawn in both modes when enabled; the extra button is drawn only
            // in minimum mode.
            if (_minimumModeEnabled)
            {
                RenderChangeModeButton(e.Graphics);
            }
            if (IsExtraBtnVisible)
            {
                RenderExtraButton(e.Graphics);
            }
            base.OnPaint(e);
        }

        /// <summary>
        /// Resizing re-applies the minimum-mode width, so while minimized the control returns to
        /// its narrow width.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            DoLayout();
            base.OnResize(e);
        }

        #endregion

        /// <summary>
        /// Fixed trail height, whatever the number of tabs.
        /// </summary>
        private static int GetTrailHeight()
        {
            return 42;
        }

        /// <summary>
        /// Throws with a message naming the reason, and BackAvailable relies on these exceptions.
        /// With nothing selected, only the empty check applies.
        /// </summary>
        [Localizable(false)]
        private void CheckBackAvailable()
        {
            if (VisibleTabs.Count == 0)
            {
                throw new InvalidOperationException("Back can only be called when there are visible tabs");
            }
            if (_selectedTab != null)
            {
                var newIndex = VisibleTabIndex(_selectedTab);
                newIndex--;
                if (newIndex < 0)
                {
                    throw new InvalidOperationException("First visible tab already selected, cannot go back.");
                }
                if (!VisibleTabs[newIndex].Enabled)
                {
                    throw new InvalidOperationException("Cannot go back as previous tab is disabled.");
                }
            }
        }

        /// <summary>
        /// Next may advance only to an existing, enabled visible tab; an index equal to the count
        /// means the last tab is already selected.
        /// </summary>
        [Localizable(false)]
        private void CheckNextAvailable()
        {
            if (VisibleTabs.Count == 0)
            {
                throw new InvalidOperationException("Next can only be called when there are visible tabs");
            }
            if (_selectedTab != null)
            {
                var newIndex = VisibleTabIndex(_selectedTab);
                newIndex++;
                if (newIndex == VisibleTabs.Count)
                {
                    throw new InvalidOperationException("Last visible tab already selected, cannot advance.");
                }
                if (!VisibleTabs[newIndex].Enabled)
                {
                    throw new InvalidOperationException("Cannot advance as next tab is disabled.");
                }
            }
        }

        /// <summary>
        /// Only minimum mode forces a width. For an image width W it is W + 4 + 8, plus 12 when the
        /// fade is shown; in normal mode it just repaints.
        /// </summary>
        private void DoLayout()
        {
            if (_minimumMode)
            {
                var width = MinimumModeWidth;
                if (_showTabFade)
                {
                    width += _tabFadeWidth;
                }
                Width = width;
            }
            Invalidate();
        }

        /// <summary>
        /// Gives each visible tab one Review call per tick, with animation off in remote sessions,
        /// and stops the timer once no visible tab reports Animating.
        /// </summary>
        private void FadeTimerTick(object sender, EventArgs e)
        {
            VisibleTabs.Each(tab => tab.Review(Animate));

            if (!VisibleTabs.Any(tab => tab.Animating))
            {
                _mouseTimer.Enabled = false;
            }
        }

        /// <summary>
        /// Points above TabsTop, in the mode button's band, never hit a tab. The loop is bounded by
        /// both _rects and the current visible count, since _rects comes from the last paint and
        /// the two may differ.
        /// </summary>
        private ChunkyTab GetTab(Point point)
        {
            var tabs = VisibleTabs;
            if (point.Y < TabsTop)
            {
                return null;
            }

            for (var i = 0; i < _rects.Count && i < tabs.Count; i++)
            {
                if (_rects[i].Contains(point))
                {
                    return tabs[i];
                }
            }
            return null;
        }

        /// <summary>
        /// The face rect removes the trail on the left and the fade on the right from the
        /// full-width layout rect; for example, width 150, trail 8 and fade 12 give x 8 and width
        /// 130.
        /// </summary>
        private Rectangle GetTabFaceRect(ChunkyTab tab)
        {
            var rect = GetTabRect(tab);
            rect.X = BreadCrumbTrailWidth;
            rect.Width -= BreadCrumbTrailWidth + TabFadeWidth;
            return rect;
        }

        /// <summary>
        /// Precondition: the tab must be visible and _rects must cover its index, otherwise the
        /// list indexer throws.
        /// </summary>
        [Localizable(false)]
        private Rectangle GetTabRect(ChunkyTab tab)
        {
            var i = VisibleTabIndex(tab);
            return _rects[i];
        }

        /// <summary>
        /// Stacks the visible tabs from TabsTop down. Each rect spans the full client width and
        /// takes the tab's IdealHeight after CalculateSize receives its 1-based number and the face
        /// width. For example, TabsTop 33 and heights 30 and 40 give rects starting at y 33 and 63.
        /// </summary>
        private void LayoutTabRects(IDeviceContext g, int tabWidth)
        {
            _rects.Clear();
            var top = TabsTop;
            var tabs = VisibleTabs;
            var tabCount = tabs.Count;
            for (var i = 0; i < tabCount; i++)
            {
                var tab = tabs[i];
                tab.CalculateSize(g, i + 1, _renderNumbers, Font, tabWidth, ButtonPadding);
                _rects.Add(new Rectangle(0, top, ClientSize.Width, tab.IdealHeight));
                top += tab.IdealHeight;
            }
        }

        /// <summary>
        /// With nothing selected the index is -1, so every tab goes through the second loop and no
        /// selected shape is drawn.
        /// </summary>
        private void PaintNonMinimumMode(System.Windows.Forms.PaintEventArgs e, ReadOnlyCollection<ChunkyTab> visibleTabs)
        {
            var selectedTabIndex = VisibleTabIndex(_selectedTab);
            if (visibleTabs.Count > 0)
            {
                var i = 0;
                // Tabs above the selected one are drawn top-down, those below it bottom-up, and
                // the selected one last so its shadow lies over both neighbours.
                for (; i < selectedTabIndex; i++)
                {
                    RenderTab(e, visibleTabs, selectedTabIndex, i);
                }
                i = visibleTabs.Count - 1;
                for (; i > selectedTabIndex; i--)
                {
                    RenderTab(e, visibleTabs, selectedTabIndex, i);
                }
                i = selectedTabIndex;
                if (i >= 0)
                {
                    using (var edgePen = new Pen(_colorScheme.ButtonSeparator, 1))
                    {
                        var rect = GetTabFaceRect(visibleTabs[i]);
                        const int curveWidth = 10;
                        const int curveRadius = 5;

                        var fadeColour = _colorScheme.ButtonSelectedGradientMiddle;

                        if (_showTabFade)
                        {
                            fadeColour = _colorScheme.ButtonSelectedGradientEnd;
                        }

                        using (var path = new GraphicsPath())
                        {
                            // altProp is the last pixel column, and prop is the gap from the
                            // face's right side to it, which also sets the radius of the two
                            // joining arcs. For example, width 150 and face right 138 give altProp
                            // 149 and prop 11.
                            var altProp = ClientRectangle.Width - 1;
                            var prop = altProp - rect.Right;

                            // The path runs down the right edge, curves into the top of the face,
                            // rounds the left corners (radius 5), runs along the bottom, curves
                            // back out to the right edge and continues to the bottom. It is left
                            // open, and FillPath closes it along the right edge.
                            path.AddLine(new Point(altProp, 0), new Point(altProp, rect.Top - prop));
                            var curveRect = new Rectangle(rect.Right - prop, rect.Top - (prop * 2), prop * 2, prop * 2);
                            path.AddArc(curveRect, 0, 90);
                            path.AddLine(new Point(rect.Right, rect.Top), new Point(rect.Left + curveRadius, rect.Top));
                            curveRect = new Rectangle(rect.Left, rect.Top, curveWidth, curveWidth);
                            path.AddArc(curveRect, -90, -90);
                            path.AddLine(new Point(rect.Left, rect.Top + curveRadius), new Point(rect.Left, rect.Bottom - curveRadius));
                            curveRect = new Rectangle(rect.Left, rect.Bottom - curveWidth, curveWidth, curveWidth);
                            path.AddArc(curveRect, -180, -90);
                            path.AddLine(new Point(rect.Left + curveWidth / 2, rect.Bottom), new Point(rect.Right, rect.Bottom));
                            curveRect = new Rectangle(rect.Right - prop, rect.Bottom, (prop * 2), (prop * 2));
                            path.AddArc(curveRect, -90, 90);
                            path.AddLine(new Point(altProp, rect.Bottom + prop), new Point(altProp, ClientRectangle.Height));

                            // Shadow: the clone moves one pixel down and right per pass and is
                            // filled five times in black at alpha 26, so overlapping passes darken
                            // where the offsets overlap.
                            using (var shadowPath = (GraphicsPath) path.Clone())
                            {
                                using (Brush shadowBrush = new SolidBrush(Color.FromArgb(26, Color.Black)))
                                using (var shadowMatrix = new Matrix(1, 0, 0, 1, 1, 1))
                                {
                                    for (var count = 0; count < 5; count++)
                                    {
                                        shadowPath.Transform(shadowMatrix);
                                        e.Graphics.FillPath(shadowBrush, shadowPath);
                                    }
                                }
                            }

                            var smoothingMode = e.Graphics.SmoothingMode;

                            // The brush spans the whole client width, so the stops are fractions
                            // of the control width: a thin highlight band in the first 1.3%, then
                            // the begin colour, the middle colour from 25% to 75%, and the end
                            // colour at the right edge.
                            using (var brush = new LinearGradientBrush(ClientRectangle, Color.Black, Color.Black, LinearGradientMode.Horizontal))
                            {
                                brush.InterpolationColors = new ColorBlend{Positions = new float[]{0, .013f, .018f, .25f, .75f, 1}, Colors = new[]{_colorScheme.ButtonSelectedHighlight, _colorScheme.ButtonSelectedHighlight, _colorScheme.ButtonSelectedGradientBegin, _colorScheme.ButtonSelectedGradientMiddle, _colorScheme.ButtonSelectedGradientMiddle, _colorScheme.ButtonSelectedGradientEnd}};
                                e.Graphics.FillPath(brush, path);
                            }

                            // DrawPath below leaves the open path's right side undrawn between the
                            // two arcs; this line fills that column with the fade colour, which is
                            // the gradient end colour when the fade is shown.
                            using (var pen = new Pen(fadeColour))
                            {
                                e.Graphics.DrawLine(pen, ClientRectangle.Right - 1, rect.Top - prop, ClientRectangle.Right - 1, rect.Bottom + prop);
                            }

                            // Antialiasing is used only for the outline, and the previous mode is
                            // restored for the tab paints that follow.
                            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
                            e.Graphics.DrawPath(edgePen, path);
                            e.Graphics.SmoothingMode = smoothingMode;
                        }
                    }
                }
            }

            // Tab contents are painted after all backgrounds, for each visible tab whose face
            // meets the clip region, with its 1-based number and its selected, hover and pressed
            // flags.
            for (var i = 0; i < visibleTabs.Count; i++)
            {
                var tab = visibleTabs[i];
                var rect = GetTabFaceRect(tab);
                if (rect.IntersectsWith(e.ClipRectangle))
                {
                    tab.Paint(e.Graphics, rect, i + 1, Equals(tab, _selectedTab), Equals(tab, _tabUnderMouse), Equals(tab, _down), _renderNumbers, Font, _colorScheme, ButtonPadding);
                }
            }
        }

        private void RenderChangeModeButton(Graphics graphics)
        {
            var changeModeBtn = ChangeModeButtonRect;
            // The image follows the mode, and is drawn at its own size inside the padded button
            // rect.
            var image = _minimumMode
            	? Properties.ImageResources._17_x_17_x_16m___expand_right
            	: Properties.ImageResources._17_x_17_x_16m___expand_left;
            var placementRectangle = changeModeBtn.ApplyPadding(_extraButtonsPadding);

            graphics.DrawImageUnscaled(image, placementRectangle);
        }

        /// <summary>
        /// Normal and hover states use their middle-to-begin gradients; when toggled down the
        /// selected colours are used, reversed while also hovered.
        /// </summary>
        private void RenderExtraButton(Graphics graphics)
        {
            var extraBtnRect = ExtraButtonRect;
            var startColour = _colorScheme.ButtonGradientMiddle;
            var endColour = _colorScheme.ButtonGradientBegin;

            //If toggled down
            if (ExtraButtonDown)
            {
                startColour = _colorScheme.ButtonSelectedGradientMiddle;
                endColour = _colorScheme.ButtonSelectedGradientBegin;

                //Invert colours as we're hovered & toggled down
                if (ExtraButtonHovered)
                {
                    // Swapping the two colours reverses the gradient direction to mark hover on a
                    // button that is down.
                    var swappedColour = startColour;
                    startColour = endColour;
                    endColour = swappedColour;
                }
            }
            else if (ExtraButtonHovered)
            {
                startColour = _colorScheme.ButtonHoverGradientMiddle;
                endColour = _colorScheme.ButtonHoverGradientBegin;
            }

            using (var brush = new LinearGradientBrush(extraBtnRect, startColour, endColour, LinearGradientMode.Horizontal))
            {
                graphics.FillRectangle(brush, extraBtnRect);
            }

            using (var edgePen = new Pen(_colorScheme.ButtonSeparator))
            {
                graphics.DrawRectangle(edgePen, extraBtnRect);
            }

            // The text is drawn upright into a bitmap whose width and height are the button's
            // height and width, then drawn rotated into the button.
            using (var bitmap = new Bitmap(extraBtnRect.Height, extraBtnRect.Width, graphics))
            {
                using (var stringGraphics = Graphics.FromImage(bitmap))
                {
                    stringGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit;
                    //Draw the extras button text in the desired font and colour
                    using (var test = new Font(Font.FontFamily, ExtraButtonTextSize, FontStyle.Bold))
                    {
                        TextRenderer.DrawText(stringGraphics, _extraButtonText, test, new Rectangle(0, 0, extraBtnRect.Height, extraBtnRect.Width), _colorScheme.Title, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
                    }
                }

                //Draw the text rotated 90 degrees anticlockwise
                var x = extraBtnRect.Left;
                var y = extraBtnRect.Top;
                // After this translate and the -90 degree rotation, bitmap point (u, v) maps to (x
                // + v, y + height - u), so the bitmap fills the button exactly and the text reads
                // from bottom to top.
                graphics.TranslateTransform(x, y + extraBtnRect.Height);
                graphics.RotateTransform(-90);
                graphics.DrawImageUnscaled(bitmap, new Point(0, 0));
                // ResetTransform restores the identity transform, not any transform the Graphics
                // had before this call.
                graphics.ResetTransform();
            }
        }

        /// <summary>
        /// Draws only unselected tabs; for the selected index it returns without drawing. Disabled
        /// colouring takes precedence over hover.
        /// </summary>
        private void RenderTab(System.Windows.Forms.PaintEventArgs e, IList<ChunkyTab> visibleTabs, int selectedTabIndex, int i)
        {
            var rect = GetTabFaceRect(visibleTabs[i]);
            const int curveWidth = 10;
            const int curveRadius = 5;
            var selected = i == selectedTabIndex;
            var topColour = _colorScheme.ButtonGradientBegin;
            var middleColour = _colorScheme.ButtonGradientMiddle;
            var bottomColour = _colorScheme.ButtonGradientEnd;
            if (!visibleTabs[i].Enabled)
            {
                topColour = _colorScheme.ButtonDisabledGradientBegin;
                middleColour = _colorScheme.ButtonDisabledGradientMiddle;
                bottomColour = _colorScheme.ButtonDisabledGradientEnd;
            }
            else if (_tabUnderMouse == visibleTabs[i])
            {
                topColour = _colorScheme.ButtonHoverGradientBegin;
                middleColour = _colorScheme.ButtonHoverGradientMiddle;
                bottomColour = _colorScheme.ButtonHoverGradientEnd;
            }

            if (!selected)
            {
                // The outline uses the scheme background darkened by 32 rather than the separator
                // colour used for the selected tab.
                using (var edgePen = new Pen(_colorScheme.Background.Darken(32)))
                {
                    using (var path = new GraphicsPath())
                    {
                        // Same meaning as in the selected shape: altProp is the last column, and
                        // prop is the gap to it and the arc radius.
                        var altProp = ClientRectangle.Width - 1;
                        var prop = altProp - rect.Right;
                        // A tab above the selected one gets the concave arc at its top-right and a
                        // straight bottom out to the right edge; a tab below it gets a straight
                        // top and the arc at its bottom-right.
                        if (i < selectedTabIndex)
                        {
                            var curveRect = new Rectangle(rect.Right - prop, rect.Top - (prop * 2), prop * 2, prop * 2);
                            path.AddArc(curveRect, 0, 90);
                            path.AddLine(new Point(rect.Right, rect.Top), new Point(rect.Left + curveRadius, rect.Top));
                        }
                        else if (i > selectedTabIndex)
                        {
                            path.AddLine(new Point(altProp, rect.Top), new Point(rect.Left + curveRadius, rect.Top));
                        }
                        else
                        {
                            path.AddLine(new Point(altProp, rect.Top), new Point(rect.Left + curveRadius, rect.Top));
                        }
                        var circleRect = new Rectangle(rect.Left, rect.Top, curveWidth, curveWidth);
                        path.AddArc(circleRect, -90, -90);
                        path.AddLine(new Point(rect.Left, rect.Top + curveRadius), new Point(rect.Left, rect.Bottom - curveRadius));
                        circleRect = new Rectangle(rect.Left, rect.Bottom - curveWidth, curveWidth, curveWidth);
                        path.AddArc(circleRect, -180, -90);

                        if (i > selectedTabIndex)
                        {
                            path.AddLine(new Point(rect.Left + curveWidth / 2, rect.Bottom), new Point(rect.Right, rect.Bottom));
                            var curveRect = new Rectangle(rect.Right - prop, rect.Bottom, prop * 2, prop * 2);
                            path.AddArc(curveRect, -90, 90);
                        }
                        else
                        {
                            path.AddLine(new Point(rect.Left + curveRadius, rect.Bottom), new Point(altProp, rect.Bottom));
                        }

                        var smoothingMode = e.Graphics.SmoothingMode;

                        // Same full-width horizontal gradient as the selected tab, without the
                        // highlight band, so every tab shares the same colour positions across the
                        // control.
                        using (var buttonBrush = new LinearGradientBrush(ClientRectangle, Color.Black, Color.Black, LinearGradientMode.Horizontal))
                        {
                            buttonBrush.InterpolationColors = new ColorBlend { Positions = new float[] { 0, .25f, .75f, 1 }, Colors = new[] { topColour, middleColour, middleColour, bottomColour } };
                            e.Graphics.FillPath(buttonBrush, path);
                        }

                        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
                        e.Graphics.DrawPath(edgePen, path);
                        e.Graphics.SmoothingMode = smoothingMode;
                    }
                }
            }
        }

        /// <summary>
        /// Repaints the button area only when the hover state actually changes.
        /// </summary>
        private void SetChangeModeButtonHovered(bool value)
        {
            if (value != _changeModeButtonHovered)
            {
                _changeModeButtonHovered = value;
                Invalidate(ChangeModeButtonRect);
            }
        }

        /// <summary>
        /// Linear search among the visible tabs using Equals; returns -1 when no visible tab
        /// matches, as for a hidden tab.
        /// </summary>
        private int VisibleTabIndex(ChunkyTab tab)
        {
            var visibleTabs = VisibleTabs;
            for (var i = 0; i < visibleTabs.Count; i++)
            {
                var visibleTab = visibleTabs[i];
                if (visibleTab.Equals(tab))
                {
                    return i;
                }
            }
            return -1;
        }
    }
}
