using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Helper;

namespace GarbeNix.UI.PagedContainers
{
	#region

	using System;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using System.Windows.Forms;
	using GarbeNix.UI.Helper;
	using GarbeNix.UI.Theming;
	using GarbeNix.UI.Events;
	using GarbeNix.UI.Dialog;
	using GarbeNix.UI.Properties;
	using System.Globalization;
	using System.Diagnostics;
	using System.IO;
	using System.ComponentModel;

	#endregion

	/// <summary>
	/// Provides a tab panel that contains all the guts of the tabstrip.
	/// </summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "It's complicated. Move on with your life.")]
	public class TabControlCore<T> : Panel where T : TabPage
	{
		#region Constants and Fields

		/// <summary>
		/// Start position for drawing tab
		/// </summary>
		internal const int PositionBorderLeft = -5;

		/// <summary>
		/// End position for drawing tab
		/// </summary>
		internal const int PositionBorderRight = 3;

		/// <summary>
		/// Gap between button select and close buttons
		/// </summary>
		const int ButtonGap = 3;

		/// <summary>
		/// Height of button select and close buttons
		/// </summary>
		const int ButtonHeight = 16;

		/// <summary>
		/// Width of button select and close buttons
		/// </summary>
		const int ButtonWidth = 16;

		/// <summary>
		/// Height for bitmap
		/// </summary>
		const int ImageHeight = 16;

		/// <summary>
		/// Width for bitmap
		/// </summary>
		const int ImageWidth = 16;

		/// <summary>
		/// Bottom button position
		/// </summary>
		const int PositionBorderBottom = 1;

		/// <summary>
		/// Top button position
		/// </summary>
		const int PositionBorderTop = 3;

		/// <summary>
		/// Boundary spacing for display
		/// </summary>
		const int PositionButtonOffset = 0;

		/// <summary>
		/// Gap around image positions bottom
		/// </summary>
		const int PositionImageGapBottom = 1;

		/// <summary>
		/// Gap around image positions left
		/// </summary>
		const int PositionImageGapLeft = 1;

		/// <summary>
		/// Gap around image positions right
		/// </summary>
		const int PositionImageGapRight = 0;

		/// <summary>
		/// Gap around image positions top
		/// </summary>
		const int PositionImageGapTop = 1;

		/// <summary>
		/// Bottom gap extra space
		/// </summary>
		const int PositionTabsBottomGap = 0;

		/// <summary>
		/// Gap to left of text 
		/// </summary>
		const int PositionTextGapLeft = 2;

		private const int TabDragFadeAmount = 128;

		/// <summary>
		/// Gap at end of tabs before the visibility buttons.
		/// </summary>
		const int TabsAreaEndInset = 0;

		/// <summary>
		/// The starting x position of the tabs as painted in the control.
		/// </summary>
		const int TabsAreaStartInset = 12;

		private readonly ContextMenuStrip _contextMenu = new ContextMenuStrip();
		private readonly ContextMenuStrip _fileBasedTabContextMenu = new ContextMenuStrip();
		private readonly ToolStripMenuItem _fileBasedTabContextMenuCopyFullPath;
		private readonly ToolStripMenuItem _fileBasedTabContextMenuOpenContainingFolder;
		private readonly ContextMenuStrip _nonFileBasedTabContextMenu = new ContextMenuStrip();

		/// <summary>
		/// The position assigned to tabs that are not displayed.
		/// </summary>
		readonly Rectangle _nullPosition = new Rectangle(-999, -999, 3000, 0);

		/// <summary>
		/// The button to pull-down the select menu.
		/// </summary>
		readonly InertButton _downButton;

		int _draggingTabIndex = -1;

		private int _lastSwapIndex = -1;

		/// <summary>
		/// A collection of all the tagPage panel heights.
		/// </summary>
		private readonly List<Rectangle> _tabHeights;

		bool _changed;

		TabControlHoverForm _hoverForm;

		/// <summary>
		/// The amount of extra spacing in the user's font.
		/// </summary>
		int _imageGapBottomExtra;

		int _imageGapTopExtra;

		int _mousePage = -1;

		Point _mouseDownLocation;
		int _mouseDownTabIndex;

		T _mouseOverPage;

		/// <summary>
		/// The space where the tabs are.
		/// </summary>
		Rectangle _pageAreaRect;

		/// <summary>
		/// The space where the pages live.
		/// </summary>
		Rectangle _pageRect;

		/// <summary>
		/// Used by repaint to determine when tabs are re-calculated.
		/// </summary>
		bool _recalculate;

		int _startPage;

		bool _tabCloseButtonIsHighlighted;
		bool _tabCloseButtonVisible = true;

		TabDragOverlayWindow<T> _tabDragOverlayWindow;
		private readonly EventableCollection<T> _tabPageCollection;

		Timer _tabHoverTimer;

		/// <summary>
		/// The space where the tabs live.
		/// </summary>
		Rectangle _tabsAreaRect;
		bool _tabSelectorEventMode;
		bool _tabSelectorsVisible = true;
		Color _textColor;

		/// <summary>
		/// The height of a line of text in the current font.
		/// </summary>
		int _textHeight;

		/// <summary>
		/// Activation history of pages.
		/// </summary>
		readonly List<T> _visibilityOrderPages;

		private IContainer components;

		#endregion

		#region Constructors and Destructors

		/// <summary>
		/// Initializes a new instance of the TabControlCore class.
		/// </summary>
		[SuppressMessage("Gendarme.Rules.Portability", "MonoCompatibilityReviewRule")]
		public TabControlCore()
		{
			TabsDraggable = true;
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);
			_tabHeights = new List<Rectangle>();
			_tabPageCollection = new EventableCollection<T>();
			_visibilityOrderPages = new List<T>();

			InitializeComponent();

			ShowLogoWhenEmpty = true;

			this._tabPageCollection.Clearing += OnClearingPages;
			this._tabPageCollection.Cleared += OnClearedPages;
			this._tabPageCollection.Added += OnInsertedPage;
			this._tabPageCollection.Removing += OnRemovingPage;
			this._tabPageCollection.Removed += OnRemovedPage;

			this._startPage = -1;
			this._textColor = Color.White;

			this._downButton = new InertButton(MetroImages.Down16, MetroImages.Down16Hot);
			this._downButton.Click += OnDownButton;
			this._downButton.Size = new Size(ButtonWidth, ButtonHeight);
			Controls.Add(this._downButton);

			AddContextMenuItem(this._fileBasedTabContextMenu, Strings.Global_Save, Resources.Save16, delegate(T tabPage) { this.TabSaveRequested.Raise(this, new TabEventArgs<T>(tabPage)); });
			AddContextMenuItem(this._fileBasedTabContextMenu, Strings.Global_Close, MetroImages.Close16Hot, this.CloseMenuItemClick);
			AddContextMenuItem(this._fileBasedTabContextMenu, Strings.Global_CloseAll, null, delegate(T _) { this.CloseAll(); });
			AddContextMenuItem(this._fileBasedTabContextMenu, Strings.TabControl_CloseAllButThis, null, this.CloseAllButThis);
			this._fileBasedTabContextMenu.Items.Add(new ToolStripSeparator());
			this._fileBasedTabContextMenuCopyFullPath = AddContextMenuItem(this._fileBasedTabContextMenu, Strings.TabControl_CopyFullPath, Resources.Copy16, CopyFullPath);
			this._fileBasedTabContextMenuOpenContainingFolder = AddContextMenuItem(this._fileBasedTabContextMenu, Strings.TabControl_OpenContainingFolder, Resources.Folder, OpenContainingFolder);

			AddContextMenuItem(this._nonFileBasedTabContextMenu, Strings.Global_Close, MetroImages.Close16Hot, this.CloseMenuItemClick);
			AddContextMenuItem(this._nonFileBasedTabContextMenu, Strings.Global_CloseAll, null, delegate(T _) { this.CloseAll(); });
			AddContextMenuItem(this._nonFileBasedTabContextMenu, Strings.TabControl_CloseAllButThis, null, this.CloseAllButThis);

			// The collection was created empty a few lines above, so this always sets the start
			// page to -1.
			if (this._tabPageCollection.Count > 0)
			{
				this._startPage = 0;
			}
			else
			{
				this._startPage = -1;
			}
			DoubleBuffered = true;

			DefineFont(SystemInformation.MenuFont);

			this.Recalculate();
		}
		private static ToolStripMenuItem AddContextMenuItem(ToolStrip menu, string itemText, Image itemImage, Action<T> handler)
		{
			ToolStripMenuItem menuItem = null;
			try
			{
				menuItem = new ToolStripMenuItem(itemText, itemImage);
				menuItem.Click += ((object sender, EventArgs args) =>
				{
					ToolStripMenuItem clickedItem = sender as ToolStripMenuItem;
					// Handlers receive the tab stored in the item's Tag by InternalMouseDown.
					// Clicks without a tab of type T are ignored.
					if (clickedItem != null && clickedItem.Tag is T)
					{
						var tab = clickedItem.Tag as T;
						handler(tab);
					}
				});
				menu.Items.Add(menuItem);
				return menuItem;
			}
			catch
			{
				if (menuItem != null)
					menuItem.Dispose();
				throw;
			}
		}
		#endregion

		#region Public Events

		/// <summary>
		/// Fired when the parent should open a new tagPage, because there is room and doubl-click was triggered.
		/// </summary>
		public event EventHandler<EventArgs> NewTabWanted;

		/// <summary>
		/// Fired after the selection of the tabs has changed.
		/// </summary>
		public event EventHandler SelectionChanged;

		/// <summary>
		/// Fired before the selection of the tabs has changed.
		/// </summary>
		public event EventHandler SelectionChanging;

		/// <summary>
		/// Event fired when tab's close button pressed.
		/// </summary>
		public event EventHandler<TabEventArgs<T>> TabClosed;

		/// <summary>
		/// Event fired when tab's close button pressed.
		/// </summary>
		public event EventHandler<TabClosingEventArgs<T>> TabClosing;

		/// <summary>
		/// Event fired when tab's save requested.
		/// </summary>
		public event EventHandler<TabEventArgs<T>> TabSaveRequested;

		/// <summary>
		/// Event fired when tab's close button pressed.
		/// </summary>
		public event EventHandler<TabsEventArgs<T>> TabsClosed;

		/// <summary>
		/// Event fired when tab's close button pressed.
		/// </summary>
		public event EventHandler<TabsClosingEventArgs<T>> TabsClosing;

		/// <summary>
		/// Event fired when the select button is pressed and the tab selector is on event mode.
		/// </summary>
		public event EventHandler<EventArgs> TabSelectorPressed;

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets or sets a value indicating whether or not the tab pages should always be shown regardless of the number
		/// of pages.
		/// </summary>
		public bool AlwaysShowTabHeaders { get; set; }

		/// <summary>
		/// Gets the controls in the tab format.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new ControlCollection Controls
		{
			get { return base.Controls; }
		}

		/// <summary>
		/// Gets or sets the font to use for all the tags.
		/// </summary>
		[Category("Appearance")]
		public override Font Font
		{
			get { return base.Font; }

			set
			{
				if (value != base.Font)
				{
					this.DefineFont(value);
					this._recalculate = true;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets the color of the drop down text.
		/// </summary>
		[Category("Appearance")]
		public override Color ForeColor
		{
			get { return this._textColor; }

			set
			{
				if (this._textColor != value)
				{
					this._textColor = value;
					this._recalculate = true;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets if hover preview showing tagpage screenshot is shown.
		/// </summary>
		public bool HoverPreview { get; set; }

		/// <summary>
		/// Gets a value indicating whether the next tag is available.
		/// </summary>
		[Browsable(false)]
		public bool NextTabAvailable
		{
			get
			{
				int selectedIndex = PageSelected;
				return (selectedIndex < this._tabPageCollection.Count - 1) && (selectedIndex > -1);
			}
		}

		/// <summary>
		/// Gets a value indicating whether the previous tag is available.
		/// </summary>
		[Browsable(false)]
		public bool PreviousTabAvailable
		{
			get { return (PageSelected > 0); }
		}

		/// <summary>
		/// Gets or sets the selected tagpgage
		/// </summary>
		[Browsable(false)]
		[DefaultValue(-1)]
		public virtual int SelectedIndex
		{
			get { return PageSelected; }

			set
			{
				if ((value >= 0) && (value < this._tabPageCollection.Count))
				{
					int prevSelected = PageSelected;

					if (prevSelected != value)
					{
						// Drawing is suspended so the switch from the old page to the new one does
						// not flicker between the two.
						this.SuspendDrawing();
						this.SelectionChanging.Raise(this);

						if (prevSelected != -1)
						{
							DeselectPage(this._tabPageCollection[prevSelected]);
						}

						if (value != -1)
						{
							this.SelectPage(this._tabPageCollection[value]);

							// Selecting a page before the first visible tab scrolls the strip back
							// so it starts at that page.
							if (value < this._startPage)
							{
								this._startPage = value;
							}
						}

						this.MakePageVisible(value);
						this.Recalculate();

						this.SelectionChanged.Raise(this);
						this.ResumeDrawing();
						Invalidate();
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets the selected tabpage in the control.
		/// </summary>
		[Browsable(false)]
		[DefaultValue(null)]
		public virtual T SelectedTab
		{
			get
			{
				int index = PageSelected;
				if (index != -1)
				{
					return this._tabPageCollection[index];
				}

				return null;
			}

			set
			{
				if (value != null)
				{
					int index = this._tabPageCollection.IndexOf(value);

					if (index != -1)
					{
						this.SelectedIndex = index;
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether to show a background logo when no tab pages are open.
		/// </summary>
		[Category("Appearance")]
		public bool ShowLogoWhenEmpty { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the tag close button is visible.
		/// </summary>
		public bool TabCloseButtonVisible
		{
			get { return this._tabCloseButtonVisible; }

			set
			{
				this._tabCloseButtonVisible = value;
				RecalculateButtons();
				Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets whether or not the tab selector context menu is enabled.
		/// </summary>
		public bool TabContextMenuEnabled { get; set; }

		/// <summary>
		/// Gets the collection of TabPages in this tabbed group.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Category("Appearance")]
		public virtual EventableCollection<T> TabPages
		{
			get { return this._tabPageCollection; }
		}

		[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Draggable", Justification = "In keeping with framework.")]
		public bool TabsDraggable { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the tab selector is an event or a context menu.
		/// </summary>
		public bool TabSelectorEventMode
		{
			get { return this._tabSelectorEventMode; }

			set
			{
				this._tabSelectorEventMode = value;
				RecalculateButtons();
				Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the tab selector button is visible.
		/// </summary>
		public bool TabSelectorsVisible
		{
			get { return this._tabSelectorsVisible; }

			set
			{
				this._tabSelectorsVisible = value;
				RecalculateButtons();
				Invalidate();
			}
		}

		#endregion

		#region Properties

		protected bool InvertPlainImages { get; set; }

		protected virtual int MaximumDrawPosition
		{
			get
			{
				int maximum = _tabsAreaRect.Right;
				if (TabCloseButtonVisible)
				{
					// Each visible button takes its width plus a gap from the right end of the
					// strip. For example, an 800-pixel strip with both buttons leaves 800 - 19 -
					// 19 = 762.
					maximum -= ButtonWidth + ButtonGap;
				}

				if (TabSelectorsVisible || TabSelectorEventMode)
				{
					maximum -= ButtonWidth + ButtonGap;
				}

				return maximum;
			}
		}

		private bool DraggingTab { get { return _draggingTabIndex >= 0; } }

		/// <summary>
		/// Gets the index of the selected page, or -1 when no page is selected.
		/// </summary>
		private int PageSelected
		{
			get
			{
				for (int i = 0; i < this._tabPageCollection.Count; i++)
				{
					if (this._tabPageCollection[i].Selected)
					{
						return i;
					}
				}

				return -1;
			}
		}

		#endregion

		#region Public Methods and Operators

		/// <summary>
		/// Sends a close for all tagPages.
		/// </summary>
		public void CloseAll()
		{
			CloseTabs(this._tabPageCollection);
		}

		/// <summary>
		/// Closes the tag.
		/// </summary>
		/// <param name="tabPage">The tagpage to close</param>
		/// <returns>Whether the close was successful</returns>
		public bool CloseTab(T tabPage)
		{
			var tabClosing = new TabClosingEventArgs<T>(tabPage);
			this.TabClosing.Raise(this, tabClosing);
			if (tabClosing.Cancel)
			{
				return false;
			}

			// IndexOf returns -1 for a page that is not in the collection, so the page must still
			// belong to this control.
			this.TabPages.RemoveAt(this._tabPageCollection.IndexOf(tabPage));

			this.TabClosed.Raise(this, new TabEventArgs<T>(tabPage));
			return true;
		}

		public void HideHoverPreview()
		{
			HoverChanged(-1);
		}

		/// <summary>
		/// Makes a tagpage visible in the tab strip.
		/// </summary>
		/// <param name="page">The page to make visible</param>
		public virtual void MakePageVisible(T page)
		{
			this.MakePageVisible(this._tabPageCollection.IndexOf(page));
		}

		/// <summary>
		/// Makes a tagpage visible in the tab strip.
		/// </summary>
		/// <param name="index">The page index to make visible</param>
		public virtual void MakePageVisible(int index)
		{
			if (index >= 0 && index < this._tabPageCollection.Count)
			{
				// If the page is before the start page, pop it to the front
				if (index < this._startPage)
				{
					this._startPage = index;
					this._recalculate = true;
					return;
				}

				// If the page is after the end, then move up the start page until that page is at the end
				int maximumDrawPosition = MaximumDrawPosition;

				// A hidden tab carries _nullPosition, whose Top is -999. Any other Top means the
				// last layout already placed it on screen.
				Rectangle r = this._tabHeights[index];
				if (r.Top != -999)
				{
					// Rectangles with top different to -999 are already visible.
					return;
				}


				// Walks left from the wanted tab, adding earlier tabs while they still fit. The
				// result is the furthest-left start page that keeps the wanted tab as the last
				// visible one.
				int currentPage = index;
				using (Graphics g = CreateGraphics())
				{
					int pageSpace = this.GetTabPageSpace(g, this._tabPageCollection[index]);
					// The wanted tab's own width and the left inset are taken first. The rest is
					// the budget for tabs before it.
					int remainingDrawSpace = maximumDrawPosition - pageSpace - TabsAreaStartInset;
					while (currentPage != 0)
					{
						pageSpace = this.GetTabPageSpace(g, this._tabPageCollection[currentPage - 1]);
						if (pageSpace > remainingDrawSpace)
						{
							break;
						}
						currentPage = currentPage - 1;
						remainingDrawSpace -= pageSpace;
					}
				}

				// Make it update if it has to
				if (currentPage != this._startPage)
				{
					this._startPage = currentPage;
					this._recalculate = true;
				}
				
			}
		}

		/// <summary>
		/// Sends a request to the control's top level parent to bring up the next available tag.
		/// </summary>
		public void NextTab()
		{
			if (this._visibilityOrderPages.Count > 1)
			{
				ShowSelector(TabControlSwitchDirection.Forward);
			}
		}

		/// <summary>
		/// Sends a request to the control's top level parent to bring up the previous available tag.
		/// </summary>
		public void PreviousTab()
		{
			if (this._visibilityOrderPages.Count > 1)
			{
				ShowSelector(TabControlSwitchDirection.Back);
			}
		}

		/// <summary>
		/// Remove the given control from the given control collection ensuring that any active control within the 
		/// Form.ActiveControl property for the control's hosting form.
		/// </summary>
		public void RemoveControl(Control.ControlCollection collection, Control item)
		{
			if (collection != null && item != null)
			{
				Button activeButton = null;
				try
				{
					// A hidden button takes focus so the control being removed is not the form's
					// ActiveControl. It is removed and disposed in every case.
					Form parentForm = item.FindForm();
					// Move the currently active button so that the control is no longer within the Form.ActiveControl property
					if (parentForm != null)
					{
						activeButton = new Button();
						activeButton.Visible = false;
						parentForm.Controls.Add(activeButton);
						parentForm.ActiveControl = activeButton;
					}
					collection.Remove(item);
					if (parentForm != null)
					{
						parentForm.Controls.Remove(activeButton);
					}
				}
				finally
				{
					if (activeButton != null)
					{
						activeButton.Dispose();
					}
				}
			}
		}

		/// <summary>
		/// Sets the toolstrip renderer to be used on every contextmenu in this tabstrip .
		/// </summary>
		/// <param name="renderer"></param>
		public virtual void SetToolStripRenderer(ToolStripRenderer renderer)
		{
			this._contextMenu.Renderer = renderer;
			this._fileBasedTabContextMenu.Renderer = renderer;
			this._nonFileBasedTabContextMenu.Renderer = renderer;
		}

		#endregion

		#region Methods

		internal static void DrawTabBorder(Rectangle rectPage, T page, Graphics graphics, bool hot, bool faded)
		{
			if (graphics == null)
			{
				throw new ArgumentNullException("graphics");
			}

			using (GraphicsPath lines = CreateTabPolygon(rectPage))
			{
				Color baseColor = ThemeManager.CurrentTheme.EffectiveBaseColor;
				Color fillColor;
				Color borderColor;

				if (hot && page.Selected)
				{
					fillColor = Color.White;
					borderColor = baseColor;
				}
				else if (page.Selected)
				{
					fillColor = baseColor;
					borderColor = baseColor;
				}
				else if (hot)
				{
					fillColor = ColorHelper.Lighten(Color.LightGray, 32);
					borderColor = Color.LightGray;
				}
				else
				{
					fillColor = Color.White;
					borderColor = Color.LightGray;
				}

				if (faded)
				{
					// A dragged tab's colours are blended halfway toward white so the tab left in
					// the strip looks like a placeholder for the overlay window.
					fillColor = ColorHelper.MergeTo(fillColor, Color.White, TabDragFadeAmount);
					borderColor = ColorHelper.MergeTo(borderColor, Color.White, TabDragFadeAmount);
				}
				using (Brush fillBrush = new SolidBrush(fillColor))
				{
					graphics.FillPath(fillBrush, lines);
				}

				using (Pen borderPen = new Pen(borderColor))
				{
					graphics.DrawPath(borderPen, lines);
				}
			}
		}

		/// <summary>
		/// Draws the close button on an open tag.
		/// </summary>
		internal static void DrawTabCloseButton(Rectangle rectTab, Graphics graphics, bool hot, bool selected,
			bool mouseOverTabCloseButton, bool faded)
		{
			Color? backColor, foreColor;
			backColor = null;
			foreColor = null;

			if (hot)
			{
				backColor = mouseOverTabCloseButton ? Color.White : ThemeManager.CurrentTheme.EffectiveBaseColor;
				foreColor = mouseOverTabCloseButton ? ThemeManager.CurrentTheme.EffectiveBaseColor : Color.White;
			}
			else if (selected)
			{
				backColor = Color.White;
				foreColor = ThemeManager.CurrentTheme.EffectiveBaseColor;
			}
			else
			{
				return;
			}

			if (faded)
			{
				backColor = Color.FromArgb(TabDragFadeAmount, backColor.Value);
			}

			int drawPosition = (rectTab.Right - ButtonWidth);
			int topPosition = rectTab.Top + ((rectTab.Height - 11) / 2);
			using (GraphicsPath path = new GraphicsPath())
			{
				using (Brush backBrush = new SolidBrush(backColor.Value))
				using (Brush foreBrush = new SolidBrush(foreColor.Value))
				{
					path.AddLines(
						 new[]
                            {
                            new PointF(drawPosition + 1, topPosition + 1), 
                            new PointF(drawPosition + 2, topPosition + 1), 
                            new PointF(drawPosition + 6, topPosition + 4.5f),
                            new PointF(drawPosition + 10, topPosition + 1), 
                            new PointF(drawPosition + 11, topPosition + 1), 
                            new PointF(drawPosition + 11, topPosition + 2),
                            new PointF(drawPosition + 7.5f, topPosition + 6), 
                            new PointF(drawPosition + 11, topPosition + 10), 
                            new PointF(drawPosition + 11, topPosition + 11),
                            new PointF(drawPosition + 10, topPosition + 11), 
                            new PointF(drawPosition + 6, topPosition + 7.5f), 
                            new PointF(drawPosition + 2, topPosition + 11),
                            new PointF(drawPosition + 1, topPosition + 11), 
                            new PointF(drawPosition + 1, topPosition + 10), 
                            new PointF(drawPosition + 4.5f, topPosition + 6), 
                            new PointF(drawPosition + 1, topPosition + 2)
                            });
					path.CloseFigure();

					graphics.FillRectangle(foreBrush, new Rectangle(drawPosition, topPosition, 12, 12));
					graphics.FillPath(backBrush, path);
				}
			}
		}

		/// <summary>
		/// Draws the image of an open tag.
		/// </summary>
		internal static void DrawTabImage(Rectangle rectTab, T page, Graphics g, int xMax, int imageGapTopExtra,
			ref int xDraw, bool hot, bool invertWhenNotHot, bool faded)
		{
			Image displayImage = ((hot | page.Selected) ? page.HotImage : page.Image);
			if (displayImage != null)
			{
				if (xDraw + 1 <= xMax)
				{
					xDraw += 1;
					var displayImageTop = rectTab.Top + 1 + imageGapTopExtra + 1;
					if (faded)
					{
						ImageHelper.DrawAlphaImageOffset(g, displayImage, TabDragFadeAmount, xDraw, displayImageTop);
					}
					else if (page.Selected && !hot && invertWhenNotHot)
					{
						ImageHelper.DrawNegativeImage(g, displayImage, new Rectangle(xDraw, displayImageTop, ImageWidth, ImageHeight));
					}
					else
					{
						g.DrawImage(displayImage, new Rectangle(xDraw, displayImageTop, ImageWidth, ImageHeight));
					}
					xDraw += ImageWidth;
				}
			}
		}

		/// <summary>
		/// Draws the assigned text of an open tag.
		/// </summary>
		internal static void DrawTabText(Rectangle rectTab, T page, Graphics g, Font drawFont, Color drawColor, int xMax, int xDraw, bool faded)
		{
			using (Font drawFontType = new Font(drawFont, FontStyle.Regular))
			{
				if (xDraw < xMax)
				{
					// If faded show faded text
					if (faded)
					{
						drawColor = Color.FromArgb(TabDragFadeAmount, drawColor);
					}
					using (SolidBrush brush = new SolidBrush(drawColor))
					{
						using (StringFormat format = new StringFormat())
						{
							format.FormatFlags = StringFormatFlags.NoWrap | StringFormatFlags.NoClip;
							format.Trimming = StringTrimming.EllipsisCharacter;
							format.Alignment = StringAlignment.Near;
							format.LineAlignment = StringAlignment.Center;

							if (xDraw < xMax)
							{
								Rectangle r = new Rectangle(xDraw, rectTab.Top, xMax - xDraw, rectTab.Height);
								g.DrawString(page.DisplayTitle, drawFontType, brush, r, format);
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Creates graphics path for tab polygon that does not draw the bottom of the tag for active tags.
		/// </summary>
		internal static GraphicsPath CreateTabPolygon(Rectangle rect)
		{

			GraphicsPath g = null;

			try
			{

				g = new GraphicsPath();
				g.AddLine(rect.Left, rect.Bottom + 1, rect.Left, rect.Top);
				g.AddLine(rect.Left, rect.Top, rect.Right - 1, rect.Top);
				g.AddLine(rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom + 1);

				return g;

			}
			catch
			{
				if (g != null)
					g.Dispose();
				throw;

			}
		}

		/// <summary>
		/// Adds the tagPage to this control.
		/// </summary>
		/// <param name="page"></param>
		protected virtual void AddTabPage(T page)
		{
			// Pages are added hidden. Only SelectPage, through HandleShowingTabPage, shows one, so
			// only the selected page is visible.
			page.Hide();
			page.Dock = DockStyle.None;
			Controls.Add(page);
			// New pages go to the front of the activation history, the same place SelectPage puts
			// a page when it is selected.
			this._visibilityOrderPages.Insert(0, page);
		}

		protected virtual void ClipDrawingTabs(Graphics graphics)
		{
			if (graphics == null)
			{
				throw new ArgumentNullException("graphics");
			}

			Rectangle clippingRectangle = this.ClippingRectangle();
			graphics.Clip = new Region(clippingRectangle);
		}

		/// <summary>
		/// Gets a rectangle that can be used to clip tabs to that distance when drawing.
		/// </summary>
		protected virtual Rectangle ClippingRectangle()
		{
			// Left in case buttons not visible
			int allowance = _tabsAreaRect.Width - MaximumDrawPosition;
			return new Rectangle(_tabsAreaRect.Left, _tabsAreaRect.Top, _tabsAreaRect.Width - allowance, _tabsAreaRect.Height);

		}

		/// <summary>
		/// Deselects the tagPage.
		/// </summary>
		/// <param name="page"></param>
		protected virtual void DeselectPage(T page)
		{
			// The screen image is captured before hiding, because HoverChanged and
			// TabHoverTimerTick show that image as the hover preview for unselected tabs.
			page.UpdateScreenImage();
			page.Selected = false;
			page.Hide();
		}

		/// <summary>
		/// Disposes the component.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (_tabHoverTimer != null)
			{
				this._tabHoverTimer.Tick -= TabHoverTimerTick;
				this._tabHoverTimer.Dispose();
				this._tabHoverTimer = null;
			}

			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
					components = null;
				}
			}

			base.Dispose(disposing);
		}

		/// <summary>
		/// Draws the tag.
		/// </summary>
		protected virtual void DrawTab(T page, Graphics graphics)
		{
			if (graphics == null)
			{
				throw new ArgumentNullException("graphics");
			}

			// Smoothing is mostly a matter of making the tag edges grey
			graphics.SmoothingMode = SmoothingMode.HighQuality;

			int pageIndex = this._tabPageCollection.IndexOf(page);
			Rectangle tabRect = this._tabHeights[pageIndex];

			bool mouseOverTab = (page == this._mouseOverPage);
			bool isDragging = (pageIndex == this._draggingTabIndex);

			DrawTabBorder(tabRect, page, graphics, mouseOverTab, isDragging);

			// Text starts half the tab height in from the left edge, matching the half-height
			// padding that GetTabPageSpace includes in the width.
			int textDrawStartPosition = tabRect.Left + PositionBorderLeft + (tabRect.Height / 2);
			// Ensure we don't write on tagpage close button
			int xMax = tabRect.Right - PositionBorderRight;
			if (this._tabCloseButtonVisible)
			{
				// 13 pixels are kept clear for the close glyph so text and image stop before it.
				// The same 13 is counted in GetTabPageSpace.
				xMax = xMax - 13;
			}

			DrawTabImage(tabRect, page, graphics, xMax, this._imageGapTopExtra, ref textDrawStartPosition, mouseOverTab, this.InvertPlainImages, isDragging);

			Color drawColor = page.Selected && !mouseOverTab ? Color.White : ThemeManager.CurrentTheme.EffectiveBaseColor;

			DrawTabText(tabRect, page, graphics, Font, drawColor, xMax, textDrawStartPosition, isDragging);

			if (this._tabCloseButtonVisible && (mouseOverTab || page.Selected))
			{
				DrawTabCloseButton(tabRect, graphics, mouseOverTab, page.Selected, this._tabCloseButtonIsHighlighted, isDragging);
			}
		}

		/// <summary>
		/// Gets the amount of space required to fit each tagpage..
		/// </summary>
		protected virtual int GetTabPageSpace(Graphics graphics, T page)
		{
			if (graphics == null)
			{
				throw new ArgumentNullException("graphics");
			}

			// PositionBorderLeft is negative, so the borders together add -2 before the content
			// widths. Half the strip height is then added to the total.
			int space = PositionBorderLeft + PositionBorderRight;

			if (page.Image != null)
			{
				// Image Width + Gap
				space += ImageWidth + PositionImageGapLeft;
			}

			if (!string.IsNullOrEmpty(page.DisplayTitle))
			{
				SizeF textSize = graphics.MeasureString(page.DisplayTitle, this.Font);
				space += PositionTextGapLeft + (int)textSize.Width + 1;
			}

			// Additional space for the ever-present Close X for the open tag
			if (TabCloseButtonVisible)
			{
				space += 13;
			}

			space += (this._tabsAreaRect.Height / 2);

			return space;
		}

		/// <summary>
		/// Handles displaying of the selected tab page
		/// </summary>
		/// <param name="page"></param>
		protected virtual void HandleShowingTabPage(T page)
		{
			page.SuspendDrawing();
			page.PerformLayout();
			page.Show();

			if (page.StartFocus != null)
			{
				page.StartFocus.Focus();
			}
			else
			{
				page.Focus();
			}

			page.ResumeDrawing(true);
		}

		protected virtual bool HideTabsCalculation()
		{
			if (this.AlwaysShowTabHeaders)
			{
				return (this._tabPageCollection.Count == 0);
			}
			return (this._tabPageCollection.Count <= 1);
		}

		protected virtual void InternalMouseDown(Point mousePosition, MouseButtons buttons)
		{
			int page = TabHitTest(mousePosition);

			// The action fires only when press and release hit the same tab. That is why this runs
			// from OnMouseUp using the index stored in OnMouseDown.
			if (page != this._mouseDownTabIndex) return;

			if (page < this._tabPageCollection.Count && page >= 0)
			{
				T tab = this._tabPageCollection[page];
				if (buttons == MouseButtons.Left ||
					 (buttons == MouseButtons.Middle && !this._tabCloseButtonVisible))
				{
					this.HoverChanged(-1);
					// The synthetic move refreshes _tabCloseButtonIsHighlighted for the release
					// point before that flag decides between close and select.
					this.OnMouseMove(new MouseEventArgs(buttons, 0, mousePosition.X, mousePosition.Y, 0));
					if (this._tabCloseButtonIsHighlighted)
					{
						// If we are in the tab close button then don't change the current tag, just close it
						this.CloseTab(tab);
					}
					else
					{
						// Otherwise, make it the selected tag and show
						this.MovePageSelection(tab);
						this.MakePageVisible(tab);

						if (tab.StartFocus != null)
						{
							tab.StartFocus.Focus();
						}
						else
						{
							tab.Focus();
						}
					}
				}
				else if (buttons == MouseButtons.Middle && this._tabCloseButtonVisible)
				{
					this.CloseTab(tab);
				}
				else if (buttons == MouseButtons.Right && this.TabContextMenuEnabled)
				{
					if (tab.FileBased)
					{
						// The menu items are shared across tabs. Each item's Tag is pointed at the
						// clicked tab so the handlers from AddContextMenuItem act on that tab.
						foreach (ToolStripItem item in this._fileBasedTabContextMenu.Items)
						{
							item.Tag = tab;
						}
						// Item 0 is the Save entry added first in the constructor. Reordering the
						// constructor's AddContextMenuItem calls would retitle the wrong item.
						this._fileBasedTabContextMenu.Items[0].Text = string.Format(CultureInfo.InvariantCulture, Strings.Global_SaveItem, Path.GetFileName(this._tabPageCollection[page].FileName));

						var pathExists = !string.IsNullOrEmpty(tab.FileName);
						_fileBasedTabContextMenuCopyFullPath.Enabled = pathExists;
						_fileBasedTabContextMenuOpenContainingFolder.Enabled = pathExists;

						this._fileBasedTabContextMenu.Show(MousePosition);
					}
					else
					{
						foreach (ToolStripItem item in this._nonFileBasedTabContextMenu.Items)
						{
							item.Tag = tab;
						}
						this._nonFileBasedTabContextMenu.Show(MousePosition);
					}

				}
			}
		}

		protected virtual void MovePageSelection(T page)

		{
			this.SuspendDrawing();
			int newPageIdx = this._tabPageCollection.IndexOf(page);
			int prevPageIdx = PageSelected;
			if (newPageIdx != prevPageIdx)
			{
				this.SelectionChanging.Raise(this);

				if (prevPageIdx != -1)
				{
					DeselectPage(_tabPageCollection[prevPageIdx]);
				}

				if (newPageIdx != -1)
				{
					this.SelectPage(this._tabPageCollection[newPageIdx]);
				}

				this.Recalculate();

				this.SelectionChanged.Raise(this);

				Invalidate();
			}

			this.ResumeDrawing();
		}

		protected virtual void OnClearedPages(object sender, EventArgs e)
		{
			this.Recalculate();

			this.SelectionChanged.Raise(this);

			Invalidate();
		}

		protected virtual void OnClearingPages(object sender, EventArgs e)
		{
			int prevSelected = PageSelected;
			if (prevSelected != -1)
			{
				this.DeselectPage(this._tabPageCollection[prevSelected]);
			}

			// An empty strip uses -1 as its start page. OnInsertedPage resets it to 0 when the
			// first page arrives.
			this._startPage = -1;

			// Page panels leave the Controls collection here, before the collection empties, while
			// the pages can still be enumerated.
			foreach (var tabPage in this._tabPageCollection)
			{
				RemoveTabPage(tabPage);
			}

			this._tabHeights.Clear();
		}

		/// <summary>
		/// Handles double click into tab area -> add new tab.
		/// </summary>
		protected override void OnDoubleClick(EventArgs e)
		{
			if (TabHitTest(PointToClient(Cursor.Position)) < 0)
			{
				NewTabWanted.Raise(this);
			}
		}

		protected virtual void OnInsertedPage(object sender, AddedEventArgs<T> e)
		{
			if (e == null)
			{
				return;
			}

			bool selectionChanged = false;

			this.SuspendDrawing();
			var page = e.Item;
			page.PropertyChanged += OnPagePropertyChanged;
			page.CloseRequested += OnPageCloseRequested;

			AddTabPage(page);

			// The new page is selected if nothing was selected yet or if it arrives already marked
			// Selected. The old selection is deselected first, so at most one page is ever
			// selected.
			int prevSelected = PageSelected;
			if (prevSelected == -1 || page.Selected)
			{
				this.SelectionChanging.Raise(this);

				if (prevSelected != -1)
				{
					this.DeselectPage(this._tabPageCollection[prevSelected]);
				}

				if (this._startPage == -1)
				{
					this._startPage = 0;
				}

				selectionChanged = true;
			}

			// One rectangle slot is added per page, which keeps _tabHeights the same length as the
			// collection. The index-based lookups in drawing and hit testing rely on that.
			this._tabHeights.Add(new Rectangle());

			if (selectionChanged)
			{
				// Layout is run before SelectPage so the page gets its final size and location
				// before it is shown and focused.
				this.Recalculate();
				this.SelectPage(page);
				this.SelectionChanged.Raise(this);
			}

			this.Recalculate();
			this.ResumeDrawing();
			Invalidate();
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods",
		MessageId = "0", Justification = "MouseEventArgs is never null according to R#")]
		protected override void OnMouseDown(MouseEventArgs e)
		{
			this._mouseDownTabIndex = this.TabHitTest(e.Location);
			this._mouseDownLocation = e.Location;

			base.OnMouseDown(e);
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			HoverChanged(-1);
			this._mouseDownTabIndex = -1;
			base.OnMouseLeave(e);
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods",
			MessageId = "0", Justification = "MouseEventArgs is never null according to R#")]
		protected override void OnMouseMove(MouseEventArgs e)
		{
			// Without a drag, a move updates the hover and close-button highlight and may start a
			// drag. During a drag, it forwards the move to the overlay and swaps tabs.
			if (!this.DraggingTab)
			{
				// The value is saved before TabHitTest, because TabHitTest recomputes
				// _tabCloseButtonIsHighlighted as a side effect.
				bool prevHighlighted = this._tabCloseButtonIsHighlighted;
				int page = TabHitTest(e.Location);

				if (this._tabCloseButtonIsHighlighted != prevHighlighted)
				{
					Invalidate(this._tabsAreaRect);
				}

				//MouseOverChanges after button changes. So if the button changes and no page changes, check for buttons.
				if (this._mousePage != page)
				{
					HoverChanged(page);
				}

				//Tab dragging
				if (this.TabsDraggable && this._tabPageCollection.Count > 1
					 && page >= 0 && page < this._tabHeights.Count
					 && Control.MouseButtons == MouseButtons.Left
					 && this._mouseDownTabIndex >= 0)
				{
					int xDrag = Math.Abs(e.Location.X - this._mouseDownLocation.X);
					int yDrag = Math.Abs(e.Location.Y - this._mouseDownLocation.Y);

					// A drag starts only after the pointer moves more than 2 pixels on either
					// axis. Smaller movement counts as a click.
					if (xDrag > 2 || yDrag > 2)
					{
						//To drag
						Rectangle rect = this._tabHeights[page];

						this._tabDragOverlayWindow = new TabDragOverlayWindow<T>(this.PointToScreen(rect.Location), rect,
							 this._tabPageCollection[page], Font, this._imageGapTopExtra);

						this._tabDragOverlayWindow.Show();
						this._draggingTabIndex = page;
						HoverChanged(-1);
						Invalidate(this._tabsAreaRect);
						this._lastSwapIndex = -1;
					}
				}
			}
			else
			{
				int newIndex = this.TabHitTestForDrag(e.Location);
				Point clientCoordinates = this._tabDragOverlayWindow.PointToClient(this.PointToScreen(e.Location));
				this._tabDragOverlayWindow.DoMouseMove(new MouseEventArgs(e.Button, e.Clicks, clientCoordinates.X, clientCoordinates.Y, e.Delta));
				// _lastSwapIndex stops the two tabs from swapping back and forth while the pointer
				// stays over the wider tab's overlap after a swap. It is cleared once the pointer
				// is back over the dragged tab.
				if (newIndex != this._draggingTabIndex && this._draggingTabIndex >= 0
					 && this._draggingTabIndex < this._tabHeights.Count && newIndex != this._lastSwapIndex
					 )
				{
					this._lastSwapIndex = this._draggingTabIndex;
					// The swap is silent so the collection does not raise remove and add events.
					// Otherwise the page would be deselected and its panel detached mid-drag.
					this._tabPageCollection.SilentSwapIndexes(this._draggingTabIndex, newIndex);
					this.Recalculate();
					Invalidate(this._tabsAreaRect);
					this._draggingTabIndex = newIndex;
				}
				else if (newIndex == this._draggingTabIndex)
				{
					this._lastSwapIndex = -1;
				}
			}

			base.OnMouseMove(e);
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods",
			MessageId = "0", Justification = "MouseEventArgs is never null according to R#")]
		protected override void OnMouseUp(MouseEventArgs e)
		{
			if (this.DraggingTab)
			{
				this._tabDragOverlayWindow.Close();
				this._tabDragOverlayWindow = null;

				this._draggingTabIndex = -1;

				this.Invalidate(this._tabsAreaRect);
			}
			else if (e.Button == MouseButtons.Left ||
			         e.Button == MouseButtons.Right ||
			         e.Button == MouseButtons.Middle)
			{
				// Tab clicks are handled on button release rather than on press. This keeps a
				// click apart from the start of a drag.
				this.InternalMouseDown(new Point(e.X, e.Y), e.Button);
			}

			this._mouseDownTabIndex = -1;

			base.OnMouseUp(e);
		}

		/// <summary>
		/// Paints the control.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			if (this._recalculate)
			{
				Recalculate();
			}

			e.Graphics.FillRectangle(Brushes.White, this._pageAreaRect);


			//Show logo if there are no pages available
			if (this._tabPageCollection.Count == 0)
			{
				using (Pen blackLine = new Pen(ColorHelper.Darken(this.BackColor, 32)))
				{
					e.Graphics.DrawRectangle(blackLine,
						new Rectangle(this._pageAreaRect.X, this._pageAreaRect.Y, this._pageAreaRect.Width - 1, this._pageAreaRect.Height - 1));
				}

				if (ShowLogoWhenEmpty)
				{
					var logoIconBounds = new Rectangle(
						this._pageAreaRect.Left + this._pageAreaRect.Width / 4,
						this._pageAreaRect.Top + this._pageAreaRect.Height / 4,
						this._pageAreaRect.Width / 2,
						this._pageAreaRect.Height / 2
						);

					Branding.WorkbenchIcon.Draw(e.Graphics, logoIconBounds.Size, logoIconBounds.Location, 255, null);
				}
			}

			//Paint Tab handles
			e.Graphics.FillRectangle(Brushes.White, this._tabsAreaRect);

			//Clip area to only tabs
			this.ClipDrawingTabs(e.Graphics);

			// Draw each tagpage
			this._tabPageCollection.Each(x => DrawTab(x, e.Graphics));
		}

		protected override void OnPaintBackground(PaintEventArgs e)
		{
		}

		protected virtual void OnRemovedPage(object sender, RemovedEventArgs<T> e)
		{
			if (e == null)
			{
				return;
			}

			// A removal at or before the first visible tab shifts every later index down by one,
			// so the start page follows. It is clamped back to 0 while pages remain.
			if (this._startPage >= e.OldIndex)
			{
				this._startPage--;

				if ((this._startPage == -1) && (this._tabPageCollection.Count > 0))
				{
					this._startPage = 0;
				}
			}

			// If the removed page was selected, the neighbour to its right is selected first, then
			// the one to its left, then page 0.
			if (this._tabPageCollection.Count > 0 && PageSelected == -1)
			{
				if (e.OldIndex < this._tabPageCollection.Count)
				{
					this.SelectPage(this._tabPageCollection[e.OldIndex]);
				}
				else if (e.OldIndex - 1 >= 0)
				{
					this.SelectPage(this._tabPageCollection[e.OldIndex - 1]);
				}
				else
				{
					this.SelectPage(this._tabPageCollection[0]);
				}
			}

			// _changed was set in OnRemovingPage when the removed page was selected.
			// SelectionChanged is raised here, after the replacement page is chosen.
			if (this._changed)
			{
				this._changed = false;
				this.SelectionChanged.Raise(this);
			}

			// Each rectangle is rewritten by the next Recalculate, so only the count has to drop
			// by one. Which entry goes does not matter.
			this._tabHeights.RemoveAt(0);
			this.Recalculate();
			Invalidate();
		}

		protected virtual void OnRemovingPage(object sender, RemovingEventArgs<T> e)
		{
			if (e == null)
			{
				return;
			}

			var page = e.Item;
			page.PropertyChanged -= OnPagePropertyChanged;
			page.CloseRequested -= OnPageCloseRequested;

			this.RemoveTabPage(page);
			// The flag is reset on every removal so a stale value from an earlier removal cannot
			// raise SelectionChanged.
			this._changed = false;

			if (page.Selected)
			{
				this.SelectionChanging.Raise(this);

				this._changed = true;
				this.DeselectPage(page);
			}
		}

		/// <summary>
		/// Used by parent panel to bump down tab size and recalculate sizes.
		/// </summary>
		/// <param name="eventargs"></param>
		protected override void OnResize(EventArgs eventargs)
		{
			Recalculate();
			Invalidate();
			base.OnResize(eventargs);
		}

		/// <summary>
		/// Used by parent panel to bump down tab size and recalculate sizes.
		/// </summary>
		protected override void OnSizeChanged(EventArgs e)
		{
			Recalculate();
			Invalidate();
			base.OnSizeChanged(e);
		}

		/// <summary>
		/// Mnemonic selects tagpage when mnemonic character is pressed.
		/// </summary>
		/// <example>
		/// If you give the tags Title "&Group1", it would allow the user to toggle to tagpage with writing "g"
		/// </example>
		/// <param name="charCode"></param>
		/// <returns></returns>
		protected override bool ProcessMnemonic(char charCode)
		{
			int cur = this._tabPageCollection.Count;
			int selected = this.SelectedIndex + 1;

			// The search starts at the tab after the selected one and wraps around. Pressing the
			// same mnemonic again moves through the tabs that share it.
			for (int i = 0; i < cur; i++)
			{
				if (selected >= cur)
				{
					selected = 0;
				}

				T tabPage = this._tabPageCollection[selected];

				if (Control.IsMnemonic(charCode, tabPage.Title))
				{
					this.SelectedTab = tabPage;
					return true;
				}

				selected++;
			}

			return false;
		}

		/// <summary>
		/// Recalculates the positions of the buttons.
		/// </summary>
		protected virtual void RecalculateButtons()
		{
			// The drop-down button is centred vertically in the strip and placed 3 pixels from its
			// right edge. When hidden, it is moved off-screen at -100.
			int top = (_tabsAreaRect.Height - ButtonHeight) / 2;
			int left = _tabsAreaRect.Right - ButtonWidth - 3;

			if (TabSelectorsVisible || TabSelectorEventMode)
			{
				this._downButton.Location = new Point(left, _tabsAreaRect.Top + top);
			}
			else
			{
				this._downButton.Left = -100;
			}
		}

		/// <summary>
		/// Recalculates the tab positioning on a single line.
		/// </summary>
		protected virtual void RecalculateSingleLineTabs(int horizontalWidth, int horizontalStartPosition, Rectangle tabPosition)
		{
			// The guard keeps the two-pixel trim from underflowing when the width is near
			// int.MinValue. A negative budget then simply hides every tab.
			if (horizontalWidth > int.MinValue + 2)
			{
				horizontalWidth -= 2;
			}

			int origXWidth = horizontalWidth;
			int selectedPage = PageSelected;

			using (Graphics graphics = this.CreateGraphics())
			{
				// Only pages that already have a slot in _tabHeights are measured. During an
				// insert the new page can be in the collection before its rectangle is added.
				var validTabPages = this._tabPageCollection.Where((t, i) => i < this._tabHeights.Count && i >= 0);
				var widthList = new List<int>();
				foreach (var page in validTabPages)
				{
					widthList.Add(GetTabPageSpace(graphics, page));
				}
				this.WorkOutTabRectangles(horizontalStartPosition, tabPosition, widthList, selectedPage, origXWidth);
				// Tabs before _startPage are scrolled off to the left. They get the off-screen
				// rectangle so hit tests and drawing skip them.
				this.AssignNullPositionToNonDisplayedTabs();
			}
		}

		protected virtual void RemoveTabPage(T page)
		{
			RemoveTabPagePanel(page);
			this._visibilityOrderPages.Remove(page);
		}

		protected virtual void RemoveTabPagePanel(T page)
		{
			RemoveControl(this.Controls, page);
		}

		protected virtual void SelectPage(T page)
		{
			page.Selected = true;
			this.HandleShowingTabPage(page);

			// The page is moved to the front of the activation history that TabControlSwitchForm
			// lists, so the most recent page comes first.
			this._visibilityOrderPages.Remove(page);
			this._visibilityOrderPages.Insert(0, page);
		}

		private static void CopyFullPath(T tabPage)
		{
			if (!string.IsNullOrEmpty(tabPage.FileName))
			{
				Clipboard.SetText(tabPage.FileName);
			}
		}

		private static void DisposeAndClear(ToolStripItemCollection itemCollection)
		{
			foreach (ToolStripItem item in itemCollection.Cast<ToolStripItem>().ToList())
			{
				var dropDownItem = item as ToolStripDropDownItem;
				if (dropDownItem != null)
				{
					DisposeAndClear(dropDownItem.DropDownItems);
				}

				item.Tag = null;
				item.Dispose();
			}

			itemCollection.Clear();
		}

		private void AssignNullPositionToNonDisplayedTabs()
		{
			for (int i = 0; i < this._startPage; i++)
			{
				if (i < this._tabHeights.Count && i >= 0)
				{
					this._tabHeights[i] = this._nullPosition;
				}
			}
		}

		private void CloseAllButThis(T tabPage)
		{
			CloseTabs(this._tabPageCollection.Where(otherPage => otherPage != tabPage));
		}

		private void CloseMenuItemClick(T tabPage)
		{
			var tabClosing = new TabClosingEventArgs<T>(tabPage);
			this.TabClosing.Raise(this, tabClosing);
			if (tabClosing.Cancel)
			{
				return;
			}

			this.TabPages.RemoveAt(this._tabPageCollection.IndexOf(tabPage));

			this.TabClosed.Raise(this, new TabEventArgs<T>(tabPage));
		}

		private void CloseTabs(IEnumerable<T> pages)
		{
			// The pages are copied first because the source may be a lazy query over the
			// collection that is about to be changed.
			var pageList = new List<T>(pages);

			var tabsClosing = new TabsClosingEventArgs<T>(pageList);
			this.TabsClosing.Raise(this, tabsClosing);
			if (tabsClosing.Cancel)
			{
				return;
			}

			// Pages are removed one at a time so the remove events fire for each one. That
			// detaches its panel and reselects a neighbour.
			pageList.Each(tab => this._tabPageCollection.Remove(tab));

			this.TabsClosed.Raise(this, new TabsEventArgs<T>(pageList));
		}

		private void ContextMenuClosed(object sender, ToolStripDropDownClosedEventArgs e)
		{
			this._contextMenu.Closed -= ContextMenuClosed;
		}

		private void ContextMenuOpening(object sender, CancelEventArgs e)
		{
			this._contextMenu.Opening -= ContextMenuOpening;
			var currentMonitor = Screen.FromPoint(MousePosition).Bounds;
			var menuMonitor = Screen.FromPoint(new Point(_contextMenu.Left, _contextMenu.Top)).Bounds;
			if (currentMonitor != menuMonitor)
			{
				_contextMenu.Show(currentMonitor.Left > menuMonitor.Left
										? new Point(currentMonitor.Left, _contextMenu.Top)
										: new Point(currentMonitor.Right - _contextMenu.Width, _contextMenu.Top));
			}
		}

		private void DefineFont(Font newFont)
		{
			base.Font = newFont;
			_textHeight = newFont.Height;
			if (_textHeight <= ImageHeight)
			{
				_imageGapTopExtra = 0;
				_imageGapBottomExtra = 0;
			}
			else
			{
				int extra = _textHeight - ImageHeight;
				_imageGapTopExtra = extra / 2;
				_imageGapBottomExtra = extra - _imageGapTopExtra;
			}
		}

		private void HoverChanged(int page)
		{
			if (HoverPreview)
			{
				//Hovering over a page:
				if (page >= 0 && page != this.PageSelected)
				{
					Rectangle rect = this._tabHeights[page];
					Image screenImage = this._tabPageCollection[page].ScreenImage;
					if (screenImage != null)
					{
						Point hoverPoint = this.PointToScreen(new Point(rect.X + (rect.Width / 2), rect.Y + rect.Height));

						if (this._hoverForm != null)
						{
							this._hoverForm.Change(screenImage, hoverPoint);
						}
						else
						{
							this._tabHoverTimer.Enabled = false;
							this._tabHoverTimer.Enabled = true;
						}
					}
				}
				else
				{
					this._tabHoverTimer.Enabled = false;
					if (HoverPreview && this._hoverForm != null)
					{
						this._hoverForm.FadeOut();
						this._hoverForm = null;
					}
				}
			}

			// Moved card highlight checking here because it always follows mouse over changed
			if (this._mousePage != page)
			{
				this._mousePage = page;
				// The hovered page is cached as well as its index so DrawTab can compare pages
				// directly.
				this._mouseOverPage = page < 0 ? null : this._tabPageCollection[page];
				this.Invalidate();
			}
		}

		[SuppressMessage("Microsoft.Mobility", "CA1601:DoNotUseTimersThatPreventPowerStateChanges",
			Justification = "The timer spends most of it's time in a disabled state")]
		private void InitializeComponent()
		{
			this.components = new Container();
			this._tabHoverTimer = new Timer(this.components);
			SuspendLayout();
			// 
			// _tabHoverTimer
			// 
			this._tabHoverTimer.Interval = 400;
			this._tabHoverTimer.Tick += TabHoverTimerTick;
			ResumeLayout(false);
		}

		private void OnDownButton(object sender, EventArgs e)
		{
			if (this._tabSelectorEventMode)
			{
				this.TabSelectorPressed.Raise(this);
				return;
			}

			// The drop-down list is rebuilt on every open. The old items are disposed first so
			// their Tag references to pages are released.
			DisposeAndClear(this._contextMenu.Items);

			foreach (T tabPage in this._tabPageCollection)
			{
				ToolStripMenuItem item = null;
				try
				{
					item = new ToolStripMenuItem(tabPage.DisplayTitle, tabPage.HotImage);
					item.Tag = tabPage;
					item.Click += SelectTabMenuItemClick;
					this._contextMenu.Items.Add(item);
				}
				catch
				{
					if (item != null)
						item.Dispose();
					throw;
				}
			}

			// Opening is subscribed just before Show so ContextMenuOpening runs for this show.
			// That handler then removes itself.
			this._contextMenu.Opening += ContextMenuOpening;
			this._contextMenu.Show(MousePosition);

			this._contextMenu.Closed += ContextMenuClosed;
		}

		private void OnPageCloseRequested(object sender, EventArgs eventArgs)
		{
			var page = sender as T;
			if (page != null)
			{
				this.CloseTab(page);
			}
		}

		private void OnPagePropertyChanged(TabPage page, TabPage.Property prop)
		{
			switch (prop)
			{
				case TabPage.Property.Title:
				case TabPage.Property.Image:
					this._recalculate = true;
					Invalidate();
					break;

				case TabPage.Property.Selected:
					{
						if (page.Selected)
						{
							MovePageSelection((T)page);
							MakePageVisible((T)page);
							Invalidate();
						}
					}
					break;

				case TabPage.Property.BigImage:
					break;
			}
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
			Justification = "Susceptible to external exceptions when short on resources.")]
		private void OpenContainingFolder(T tabPage)
		{
			if (!string.IsNullOrEmpty(tabPage.FileName))
			{
				try
				{
					string tabPath = Path.GetDirectoryName(tabPage.FileName);
					if (string.IsNullOrEmpty(tabPath))
					{
						ErrorDialog.Show(Strings.Global_CouldNotOpenDirectory, Strings.TabControlCore_CouldNotOpenDirectoryNoFileName, Application.ProductName,
							this);
						return;
					}

					Process.Start(tabPath);
				}
				catch (Exception ex)
				{
					ErrorDialog.Show(Strings.Global_CouldNotOpenDirectory,
						string.Format(CultureInfo.CurrentCulture, Strings.TabControlCore_CouldNotOpenDirectory, ex.Message),
						Application.ProductName, this);
				}
			}
		}

		/// <summary>
		/// Recalculates the space for the tabstrip control.
		/// </summary>
		private void Recalculate()
		{
			_recalculate = false;

			// The strip height comes from the image height plus any extra needed so text taller
			// than the 16-pixel image still fits. For example, a font 20 pixels high with 16-pixel
			// images adds 2 above and 2 below, giving 1+2+16+2+1+1 = 23.
			int tabsHeight = PositionImageGapTop + _imageGapTopExtra + ImageHeight + _imageGapBottomExtra +
				 PositionImageGapBottom + PositionBorderBottom;
			int pageStartHeight = PositionBorderTop + tabsHeight;

			bool hideTabs = HideTabsCalculation();
			if (hideTabs)
			{
				this._pageAreaRect = new Rectangle(
					 0,
					 0,
					 Width,
					 Height
					 );

				this._tabsAreaRect = new Rectangle(0, 0, 0, 0);
			}
			else
			{
				this._pageAreaRect = new Rectangle(
					 0,
					 pageStartHeight,
					 Width,
					 Height - pageStartHeight
					 );

				this._tabsAreaRect = new Rectangle(0, 0, Width, pageStartHeight);
			}

			if (!hideTabs && this._tabPageCollection.Count > 0)
			{
				// A width of -2 is a placeholder. WorkOutTabRectangles sets X and Width for each
				// displayed tab and keeps only the Top and Height.
				Rectangle defaultTagPage = new Rectangle(
					 0,
					 this._tabsAreaRect.Bottom - tabsHeight,
					 -2,
					 tabsHeight
					 );

				int xStart = (this._tabsAreaRect.Left + TabsAreaStartInset);
				int spaceLeft = MaximumDrawPosition - xStart;
				this.RecalculateSingleLineTabs(spaceLeft, xStart, defaultTagPage);
			}

			// Re-size each tagPage to reflect new tagpage space
			this._pageRect = this._pageAreaRect;

			var newTabPageLocation = new Point(this._pageRect.Left, this._pageRect.Top);
			var newTabPageSize = new Size(this._pageRect.Width, this._pageRect.Height);

			// Every page, hidden or shown, is sized to the page area, so switching tabs needs no
			// layout pass.
			foreach (var page in this._tabPageCollection)
			{
				page.Size = newTabPageSize;
				page.Location = newTabPageLocation;
			}

			this.RecalculateButtons();
		}

		private void SelectTabMenuItemClick(object sender, EventArgs e)
		{
			var clickedItem = sender as ToolStripMenuItem;
			if (clickedItem != null)
			{
				this.SelectedTab = (T)clickedItem.Tag;
			}

			if (this._contextMenu != null)
			{
				// The items hold page references in Tag, so they are released as soon as a choice
				// is made.
				DisposeAndClear(this._contextMenu.Items);
			}
		}

		private bool ShouldSerializeForeColor()
		{
			return (this._textColor != DefaultForeColor);
		}

		/// <summary>
		/// Shows the advanced tab switch dialog to select between tabs to switch.
		/// </summary>
		private void ShowSelector(TabControlSwitchDirection direction)
		{
			using (TabControlSwitchForm<T> changer = new TabControlSwitchForm<T>(this._visibilityOrderPages, direction))
			{
				changer.ShowDialog();

				if (changer.SelectedPage != null)
				{
					Refresh();
					SelectedTab = changer.SelectedPage;
				}
			}
		}

		/// <summary>
		/// Gets the tagpage that the point lies inside.
		/// </summary>
		/// <param name="pos"></param>
		/// <returns>The index of the tag page the point lies within, or -1 when it lies on the tab selector or on no tag page.</returns>
		private int TabHitTest(Point pos)
		{
			// The highlight flag is reset on every call, so any hit test, including the one from
			// OnDoubleClick, also updates the close-button hover state.
			this._tabCloseButtonIsHighlighted = false;

			for (int i = 0; i < this._tabHeights.Count; i++)
			{
				Rectangle tagRectangle = this._tabHeights[i];

				// The width is widened by one pixel so the one-pixel gap between tabs still counts
				// as part of the tab to its left.
				tagRectangle = new Rectangle(tagRectangle.X, tagRectangle.Y, tagRectangle.Width + 1, tagRectangle.Height);

				if (tagRectangle.Contains(pos))
				{
					// The drop-down button sits over the right end of the tab strip. Points at or
					// right of it belong to the button, not to a tab.
					if ((TabSelectorsVisible || TabSelectorEventMode) && pos.X >= _downButton.Left)
					{
						return -1;
					}

					this._tabCloseButtonIsHighlighted = this._tabCloseButtonVisible &&
							  new Rectangle(tagRectangle.Right - ButtonWidth, tagRectangle.Top + ((tagRectangle.Height - 11) / 2),
											12, 12).Contains(pos);

					return i;
				}
			}
			return -1;

		}

		/// <summary>
		/// Gets the tagpage that the point will lie inside if in this position after the drag is complete.
		/// </summary>
		/// <param name="pos"></param>
		/// <returns>The index of the tag page the point will lie within.</returns>
		private int TabHitTestForDrag(Point pos)
		{
			// Hidden tabs are told apart by a Left of 0 or less. Pointers left of the tab area map
			// to the first visible tab, and pointers past the last tab map to the last visible
			// one.
			if (this._tabHeights.Count == 0)
			{
				return 0;
			}
			else if (pos.X < (this.ClientRectangle.Left + TabsAreaStartInset))
			{
				for (int i = 0; i < this._tabHeights.Count; i++)
				{
					Rectangle tempRect = this._tabHeights[i];
					if (tempRect.Left > 0)
					{
						return i;
					}
				}
				return 0;
			}
			else
			{


				// Max throws when no rectangle has a positive Left. This branch relies on at least
				// one tab being displayed while a drag is active.
				int maxX = this._tabHeights.Where(x => x.Left > 0).Max(x => x.Right);

				if (pos.X > maxX)
				{
					for (int i = this._tabHeights.Count - 1; i >= 0; i--)
					{
						if (this._tabHeights[i].Left > 0)
						{
							return i;
						}
					}
					return 0;
				}

				for (int i = 0; i < this._tabHeights.Count; i++)
				{

					Rectangle tagRectangle = this._tabHeights[i];
					if (pos.X >= tagRectangle.Left && pos.X <= tagRectangle.Right && tagRectangle.Left > 0)
					{
						return i;
					}
				}
				return 0;
			}
		}

		private void TabHoverTimerTick(object sender, EventArgs e)
		{
			// The index is checked again because pages may have been removed during the timer
			// interval.
			if (this._mousePage >= 0 && this._mousePage < this._tabPageCollection.Count)
			{
				Rectangle rect = this._tabHeights[this._mousePage];
				Image screenImage = this._tabPageCollection[this._mousePage].ScreenImage;
				if (screenImage != null)
				{
					Point hoverPoint = this.PointToScreen(new Point(rect.X + (rect.Width / 2), rect.Y + rect.Height));
					this._hoverForm = new TabControlHoverForm(screenImage, hoverPoint);
					this._hoverForm.FadeIn();
				}
			}
			this._tabHoverTimer.Enabled = false;
		}

		/// <summary>
		/// Lays out tabs from _startPage onward and adjusts _startPage until the selected tab fits.
		/// The loop scrolls right while the selected tab is cut off and scrolls left while there is
		/// spare room after the last tab. It ends when neither applies, or when the layout reaches
		/// page zero.
		/// </summary>
		private void WorkOutTabRectangles(int xStartPos, Rectangle tabPosition, IList<int> widthList, int selectedPage, int origXWidth)
		{
			while (true)
			{
				int xWidthRemaining = origXWidth;
				int lastDisplayedTab = -1;
				int xposition = xStartPos;
				bool pageCutoffFound = false;
				for (int i = _startPage; i < this._tabPageCollection.Count; i++)
				{

					// widthList is indexed by page index, so it must hold one entry per page from
					// index 0, not only entries from _startPage on.
					int pageWidth = widthList[i];
					// Once one tab does not fit, every later tab is hidden as well, even if a
					// narrower one would fit, so the visible tabs stay in one contiguous run.
					if (pageWidth > xWidthRemaining || pageCutoffFound)
					{
						pageCutoffFound = true;

						if (i < this._tabHeights.Count && i >= 0)
						{
							this._tabHeights[i] = this._nullPosition;
						}
					}
					else
					{
						lastDisplayedTab = i;

						tabPosition.X = xposition;
						tabPosition.Width = pageWidth;
						if (i < this._tabHeights.Count && i >= 0)
						{
							this._tabHeights[i] = tabPosition;
						}
						// The extra pixel is a one-pixel gap between neighbouring tabs. Remaining
						// width is reduced by the same amount so position and budget stay in step.
						xposition += pageWidth + 1;
						xWidthRemaining -= pageWidth + 1;
					}
				}

				// While a tab is being dragged, _startPage is frozen so the strip does not scroll
				// under the cursor. Swaps then happen only among tabs already on screen.
				if (DraggingTab)
				{
					break;
				}

				// The selected tab lies past the last one that fit, so the strip scrolls right by
				// one tab and the layout is redone.
				if (selectedPage > lastDisplayedTab && lastDisplayedTab >= 0)
				{
					this._startPage++;
				}
				else if (xWidthRemaining > 0 && _startPage > 0 && lastDisplayedTab == this._tabPageCollection.Count - 1 &&
					 widthList[_startPage - 1] < xWidthRemaining)
				{
					this._startPage--;
					if (_startPage == 0 || xWidthRemaining <= 0)
					{
						break;
					}
				}
				else
					break;
			}
		}

		#endregion
	}
}
