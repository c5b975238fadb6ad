/*
 * A custom-drawn WinForms check box that can also render as a radio button and animates fades
 * between interaction states. Input events call AddTransitionTo or RemoveTransitionFrom. These
 * queue wax or wane items, and ReviewQueuedTransitions prunes the queue, starts the next item and
 * creates or destroys a 20 ms timer. While a transition runs, each tick moves _transitionAlpha
 * toward 255 or 0. When it arrives, the tick merges the state into _activeStates or clears it
 * there, then reviews the queue again. OnPaint draws the settled states opaque, overlays the
 * running state at the transition alpha and then draws the label, whose measured width drives
 * auto-sizing in DoLayout.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using GarbeNix.UI.Helper;
using GarbeNix.UI.Properties;

namespace GarbeNix.UI.Input
{
	public class CheckBox : Control
	{
		private const int ButtonBorderWidth = 1;
		/// <summary>
		/// Settled state flags, drawn at full opacity. A waxing state joins these only when its
		/// fade completes, and a waning state leaves them as soon as its fade starts.
		/// </summary>
		private ActiveStates _activeStates = ActiveStates.Normal;
		private bool _autoSize = true;
		/// <summary>
		/// Pending transitions in arrival order. The head becomes the running transition once
		/// _transitionState is null.
		/// </summary>
		private readonly List<TransitionQueueItem> _queuedTransitions = new List<TransitionQueueItem>();
		/// <summary>
		/// Created lazily and owned by _components; null whenever no transition is running or
		/// queued.
		/// </summary>
		private Timer _animateTimer;
		private bool _checked = false;
		private IContainer _components;
		/// <summary>
		/// DoLayout remeasures the text while this is zero; InvalidateSizeCalculation resets it.
		/// </summary>
		private int _contentHeight;
		/// <summary>
		/// Label width plus a 32 pixel offset, rewritten by every DrawCommandLinkText call,
		/// including each paint, and used as the width when auto-sizing.
		/// </summary>
		private int _contentWidth;
		private bool _focused;
		private bool _radioMode = false;
		/// <summary>
		/// Opacity, from 0 to 255, of the overlay for _transitionState.
		/// </summary>
		private int _transitionAlpha = 255;
		private TransitionEffects _transitionEffect = TransitionEffects.Wane;
		/// <summary>
		/// State currently fading in or out, or null when no transition is running.
		/// </summary>
		private ActiveStates? _transitionState = ActiveStates.Normal;

		public CheckBox()
		{
			InitialiseClass();
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Browsable(true)]
		[DefaultValue(true)]
		[Category("Layout")]
		public override bool AutoSize
		{
			get { return _autoSize; }
			set
			{
				_autoSize = value;
				// Setting this remeasures and may resize the control at once.
				InvalidateSizeCalculation();
			}
		}

		[Description("Whether the check box is checked or not.")]
		[Category("Appearance")]
		public bool Checked
		{
			get { return _checked; }
			set
			{
				_checked = value;
				// This setter bypasses OnClick, so Click handlers are not raised.
				Invalidate();
			}
		}

		[Description("Whether the check box is drawn as a radio button.")]
		[Category("Appearance")]
		public bool RadioMode
		{
			get { return _radioMode; }
			set
			{
				_radioMode = value;
				Invalidate();
			}
		}

		public override string Text
		{
			get { return base.Text; }
			set
			{
				base.Text = value;
				InvalidateSizeCalculation();
			}
		}

        /// <summary>
        /// True only when every bit of state is set. For example, testing Pressed (14) needs all
        /// three press bits, and testing Normal (0) is always true.
        /// </summary>
        private static bool HaveActiveState(ActiveStates states, ActiveStates state)
        {
            return (states & state) == state;
        }

        /// <summary>
        /// The timer belongs to _components, so disposing the container disposes it. Its Tick
        /// handler is detached first.
        /// </summary>
        protected override void Dispose(bool disposing)
		{
			if (disposing && (_components != null))
			{
				if (_animateTimer != null)
				{
					_animateTimer.Tick -= AnimateTimerTick;
				}
				_components.Dispose();
			}
			base.Dispose(disposing);
		}

		protected override void OnClick(EventArgs e)
		{
			// The value is flipped before base.OnClick so Click handlers see the new value. In
			// radio mode a click also unchecks.
			_checked = !_checked;
			Invalidate();

			base.OnClick(e);
		}

		protected override void OnEnabledChanged(EventArgs e)
		{
			if (Enabled)
			{
				// Enabling and disabling go through the same queued, animated path as hover and
				// press.
				RemoveTransitionFrom(ActiveStates.Disabled);
			}
			else
			{
				AddTransitionTo(ActiveStates.Disabled);
			}

			base.OnEnabledChanged(e);
		}

		protected override void OnFontChanged(EventArgs e)
		{
			InvalidateSizeCalculation();

			base.OnFontChanged(e);
		}

		protected override void OnGotFocus(EventArgs e)
		{
			_focused = true;
			Invalidate();
			base.OnGotFocus(e);
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "KeyEventArgs is never null according to R#")]
		protected override void OnKeyDown(KeyEventArgs e)
		{
			// Space down only shows the pressed look; the toggle happens on key up.
			if (e.KeyCode == Keys.Space)
			{
				AddTransitionTo(ActiveStates.SpacePressed);
			}

			base.OnKeyDown(e);
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "KeyPressEventArgs is never null according to R#")]
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			// Enter toggles at once, with no pressed animation.
			if (e.KeyChar == '\r' || e.KeyChar == '\n')
			{
				OnClick(new EventArgs());
			}

			base.OnKeyPress(e);
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "KeyEventArgs is never null according to R#")]
		protected override void OnKeyUp(KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Space)
			{
				// Releasing Space fades out the pressed look and then toggles, so holding Space
				// toggles only once.
				RemoveTransitionFrom(ActiveStates.SpacePressed);
				OnClick(new EventArgs());
			}

			base.OnKeyUp(e);
		}

		protected override void OnLostFocus(EventArgs e)
		{
			_focused = false;
			Invalidate();

			base.OnLostFocus(e);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			AddTransitionTo(ActiveStates.MousePressed);

			base.OnMouseDown(e);
		}

		protected override void OnMouseEnter(EventArgs e)
		{
			AddTransitionTo(ActiveStates.Hot);

			base.OnMouseEnter(e);
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			RemoveTransitionFrom(ActiveStates.Hot);

			base.OnMouseLeave(e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			RemoveTransitionFrom(ActiveStates.MousePressed);

			base.OnMouseUp(e);
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "PaintEventArgs is never null according to R#")]
		protected override void OnPaint(PaintEventArgs e)
		{
			// The base layer is always opaque. During a transition, the overlay adds the running
			// flag at the current alpha: it fades in while waxing, and while waning it fades out
			// from 255 because the flag has already left _activeStates.
			DrawActiveState(e.Graphics, _activeStates, 255);

			if ((_transitionAlpha > 0) && _transitionState.HasValue)
			{
				DrawActiveState(e.Graphics, _activeStates | _transitionState.Value, _transitionAlpha);
				DrawCommandLinkText(e.Graphics, out _contentWidth);
			}
			else
			{
				DrawCommandLinkText(e.Graphics, out _contentWidth);
			}

			base.OnPaint(e);
		}

        /// <summary>
        /// Corner boxes are cornerSize squares anchored at padded2's near and far edges; the second
        /// padding takes cornerSize off the right and bottom for that reason. Arcs from 180, 270,
        /// 360 and 90 degrees trace clockwise from top-left, and CloseFigure adds the straight
        /// edges. The fill is drawn after the border, so it paints over the inner half of the
        /// stroke. With a 24 by 24 rect and cornerSize 23 the shape is nearly a circle.
        /// </summary>
        private static void RenderRoundedRect(Graphics g, Rectangle rect, Pen pen, Brush brush, bool fill, bool border, int cornerSize)
		{
			var cornerSizes = new Size(cornerSize, cornerSize);
			var penPadding = new Padding((int) pen.Width);
			Rectangle contained = rect;
			var padded1 = contained.ApplyPadding(penPadding);
			var padded2 = padded1.ApplyPadding(new Padding(0, 0, cornerSizes.Width, cornerSizes.Height));

			var topLeftCorner = new Rectangle(
				padded2.Left,
				padded2.Top,
				cornerSizes.Width,
				cornerSizes.Height);

			var topRightCorner = new Rectangle(
				padded2.Right,
				padded2.Top,
				cornerSizes.Width,
				cornerSizes.Height);

			var bottomLeftCorner = new Rectangle(
				padded2.Left,
				padded2.Bottom,
				cornerSizes.Width,
				cornerSizes.Height);

			var bottomRightCorner = new Rectangle(
				padded2.Right,
				padded2.Bottom,
				cornerSizes.Width,
				cornerSizes.Height);

			using (var path = new GraphicsPath())
			{
				path.AddArc(topLeftCorner, 180, 90);
				path.AddArc(topRightCorner, 270, 90);
				path.AddArc(bottomRightCorner, 360, 90);
				path.AddArc(bottomLeftCorner, 90, 90);
				path.CloseFigure();
				if (border)
				{
					g.DrawPath(pen, path);
				}
				if (fill)
				{
					g.FillPath(brush, path);
				}
			}
		}

		private void AddTransitionTo(ActiveStates state)
		{
			// If the same state is waning, the direction is simply reversed so the fade continues
			// from the current alpha. Otherwise the request is queued.
			if (_transitionState.HasValue && _transitionEffect == TransitionEffects.Wane && _transitionState.Value == state)
			{
				_transitionEffect = TransitionEffects.Wax;
			}
			else
			{
				_queuedTransitions.Add(new TransitionQueueItem(state, TransitionEffects.Wax));
				ReviewQueuedTransitions();
			}
		}

		private void AnimateTimerTick(object sender, EventArgs e)
		{
			var oldTransitionAlpha = _transitionAlpha;

			if (_transitionState.HasValue)
			{
				// Step size: 16 per tick reaches 255 in 16 ticks, about 320 ms at 20 ms. Focus,
				// any press bit (mask 14) or a non-empty queue uses 48, which takes 6 ticks, about
				// 120 ms.
				var change = 16;
				if (HaveActiveState(_transitionState.Value, ActiveStates.Focused) || ((int) _transitionState.Value & 14) > 0 || _queuedTransitions.Count > 0)
				{
					change = 48;
				}

				if (_transitionEffect == TransitionEffects.Wax)
				{
					_transitionAlpha += change;
					if (_transitionAlpha >= 255)
					{
						_transitionAlpha = 255;
						// The waxed flag becomes settled, and the next queued item may start
						// straight away.
						_activeStates |= _transitionState.Value;
						_transitionState = null;
						ReviewQueuedTransitions();
					}
				}
				else
				{
					_transitionAlpha -= change;
					if (_transitionAlpha <= 0)
					{
						_transitionAlpha = 0;
						// Clears the flag, which was already removed when the wane began.
						_activeStates &= ~_transitionState.Value;
						_transitionState = null;
						ReviewQueuedTransitions();
					}
				}
			}

			// Repaints only when alpha changed, so ticks with no running transition draw nothing.
			if (oldTransitionAlpha != _transitionAlpha)
			{
				Invalidate();
			}
		}

        /// <summary>
        /// Creates the animation timer
        /// </summary>
        [SuppressMessage("Microsoft.Mobility", "CA1601:DoNotUseTimersThatPreventPowerStateChanges", Justification = "Timer only used during animation")]
        private void CreateAnimateTimer()
		{
			if (_animateTimer == null)
			{
				// Passing _components makes the container own the timer for disposal.
				_animateTimer = new Timer(_components);
				_animateTimer.Tick += AnimateTimerTick;
				_animateTimer.Enabled = true;
				_animateTimer.Interval = 20;
			}
		}

        /// <summary>
        /// Destroys the animation timer
        /// </summary>
        private void DestroyAnimateTimer()
		{
			if (_animateTimer != null)
			{
				_animateTimer.Tick -= AnimateTimerTick;
				_animateTimer.Enabled = false;
				_animateTimer = null;
			}
		}

		private void DoLayout()
		{
			// Measurement is done by drawing the label on a temporary Graphics. Minimum sizes are
			// applied only when nonzero.
			if (_contentHeight == 0)
			{
				using (Graphics graphics = CreateGraphics())
				{
					DrawCommandLinkText(graphics, out _contentWidth);
				}
			}

			if (_autoSize)
			{
				Width = _contentWidth;
			}

			if (MinimumSize.Height != 0)
			{
				if (Height < MinimumSize.Height)
				{
					Height = MinimumSize.Height;
				}
			}

			if (MinimumSize.Width != 0)
			{
				if (Width < MinimumSize.Width)
				{
					Width = MinimumSize.Width;
				}
			}

			Invalidate();
		}

        /// <summary>
        /// Draws the active state of the check box
        /// </summary>
        /// <param name="g">The graphics</param>
        /// <param name="activeStates">Available active states</param>
        /// <param name="alpha">The alpha value to draw with</param>
        private void DrawActiveState(Graphics g, ActiveStates activeStates, int alpha)
		{
			if (alpha == 0)
			{
				return;
			}

            // Height is forced to 24 on every draw, matching the 24 pixel glyph and the label
            // centred at y = 12.
            this.Height = 24;

            // Drawing into an offscreen bitmap lets the whole state be blended onto g at the given
            // alpha by DrawAlphaImage.
            using (var bitmap = new Bitmap(ClientSize.Width, ClientSize.Height, g))
            {
                using (var bitmapGraphics = Graphics.FromImage(bitmap))
                {
                    bitmapGraphics.SmoothingMode = SmoothingMode.HighQuality;

                    var outerOverlayNormal = Parent.BackColor;
                    var innerOverlayNormal = Enabled ? Parent.BackColor.Darken(96) : Color.LightGray;
                    var outerFocusedOverlayNormal = Parent.BackColor;
                    var innerFocusedOverlayNormal = Parent.BackColor;

                    // Hot darkens the outer ring and makes the gradient run from the back colour
                    // at the top to slightly darker at the bottom.
                    if (HaveActiveState(activeStates, ActiveStates.Hot))
                    {
                        outerOverlayNormal = Parent.BackColor.Darken(64);
                        innerFocusedOverlayNormal = Parent.BackColor;
                        outerFocusedOverlayNormal = Parent.BackColor.Darken(20);
                    }

                    // Mask 14 means any press bit. Being tested after Hot, it wins when both are
                    // set, darkening the top of the gradient instead.
                    if (((int)activeStates & 14) > 0)
                    {
                        outerOverlayNormal = Parent.BackColor.Darken(64);
                        innerFocusedOverlayNormal = Parent.BackColor.Darken(30);
                        outerFocusedOverlayNormal = Parent.BackColor;
                    }

                    using (var penOverlayNormal = new Pen(outerOverlayNormal, 1.0f))
                    {
                        using (var penFocusedOverlayNormal = new Pen(innerOverlayNormal, 1.0f))
                        {
                            using (Brush brush = new LinearGradientBrush(ClientRectangle, innerFocusedOverlayNormal, outerFocusedOverlayNormal, LinearGradientMode.Vertical))
                            {
                                // The same brush fills both the outer square of the control height
                                // and the 16 pixel inner box at (4, 4).
                                RenderRoundedRect(bitmapGraphics, new Rectangle(0, 0, ClientRectangle.Height, ClientRectangle.Height), penOverlayNormal, brush, true, true, 23);
                                RenderRoundedRect(bitmapGraphics, new Rectangle(4, 4, 16, 16), penFocusedOverlayNormal, brush, true, true, 15);
                                var tickImage = Resources.CheckBoxTick;

                                if (_radioMode)
                                {
                                    tickImage = Resources.CheckBoxRadio;
                                }

                                if (_checked)
                                {
                                    if (!Enabled)
                                    {
                                        // When disabled, a greyed copy of the tick is generated on
                                        // each draw.
                                        tickImage = (Bitmap)tickImage.GenerateDisabledImage();
                                    }

                                    bitmapGraphics.DrawImage(tickImage, 0, 0, tickImage.Width, tickImage.Height);
                                }

                                ImageHelper.DrawAlphaImage(g, bitmap, alpha);
                            }
                        }
                    }
                }
            }
        }

		private void DrawCommandLinkText(Graphics g, out int contentWidth)
		{
			// Uses a fixed Segoe UI face at 9 points times the helper's scale factor.
			var capColor = Enabled ? ColorTranslator.FromHtml("#4C4C4C") : Color.LightGray;
			var scaleFactor = ControlHelper.GetAutoScaleModeFontSizeFactor(this, g);

			using (Font font = new Font("Segoe UI", 9f * scaleFactor, FontStyle.Regular, GraphicsUnit.Point))
			{
				var flags = TextFormatFlags.NoPadding;
				// Measures with no size limit, which gives a single-line size; WordBreak is added
				// only for drawing.
				var measuredTextSize = TextRenderer.MeasureText(g, Text, font, new Size(0, 0), flags);
				// The label starts at x = 28, right of the glyph, and is centred on y = 12. For
				// example, a height of 15 gives a top of 12 - 7 = 5.
				var textRect = new Rectangle(28, 12 - (measuredTextSize.Height / 2), measuredTextSize.Width, measuredTextSize.Height);
				flags = flags | TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis;

				TextRenderer.DrawText(g, Text, font, textRect, capColor, flags);
				if (_focused)
				{
					using (Pen p = new Pen(Color.Black))
					{
						p.DashStyle = DashStyle.Dot;
						// Focus cue: a dotted rectangle around the measured text bounds.
						g.DrawRectangle(p, textRect);
					}
				}

				// For example, text 60 pixels wide yields a content width of 92.
				contentWidth = measuredTextSize.Width + 32;
			}
		}

		private void InitialiseClass()
		{
			_components = new Container();
			// Stops the timer when the window handle goes away.
			HandleDestroyed += SexyCheckBoxHandleDestroyed;

			// Double buffering plus a transparent back colour let the parent's colour show around
			// the glyph without flicker.
			DoubleBuffered = true;
			SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			BackColor = Color.Transparent;

			TabStop = true;
            ResizeRedraw = true;
			Invalidate();
		}

		private void InvalidateSizeCalculation()
		{
			_contentHeight = 0;
			_contentWidth = 0;
			DoLayout();
		}

		/// <summary>
		/// Mirror of AddTransitionTo: a running wax of the same state is reversed into a wane;
		/// otherwise a wane is queued.
		/// </summary>
		private void RemoveTransitionFrom(ActiveStates state)
		{
			if (_transitionState.HasValue && _transitionEffect == TransitionEffects.Wax && _transitionState.Value == state)
			{
				_transitionEffect = TransitionEffects.Wane;
			}
			else
			{
				_queuedTransitions.Add(new TransitionQueueItem(state, TransitionEffects.Wane));
				ReviewQueuedTransitions();
			}
		}

		private void ReviewQueuedTransitions()
		{
			// First pass: a wax and a wane of the same state cancel, and both are removed. For
			// example, hovering in and out while a press animates leaves nothing for Hot. The
			// index is not advanced after a removal because the list has shifted.
			var i = 0;
			while (i < _queuedTransitions.Count)
			{
				var item = _queuedTransitions[i];
				var itemOkay = true;
				for (var x = 0; x < _queuedTransitions.Count; x++)
				{
					if (x != i)
					{
						TransitionQueueItem oitem = _queuedTransitions[x];
						if ((item.State == oitem.State) && (item.Effect != oitem.Effect))
						{
							_queuedTransitions.Remove(item);
							_queuedTransitions.Remove(oitem);
							itemOkay = false;
							break;
						}
					}
				}

				if (itemOkay)
				{
					i++;
				}
			}

			// Second pass: exact duplicates collapse to one item.
			i = 0;
			while (i < _queuedTransitions.Count)
			{
				var item = _queuedTransitions[i];
				var itemOkay = true;
				for (var x = 0; x < _queuedTransitions.Count; x++)
				{
					if (x != i)
					{
						TransitionQueueItem oitem = _queuedTransitions[x];
						if (Equals(item, oitem))
						{
							_queuedTransitions.Remove(oitem);
							itemOkay = false;
							break;
						}
					}
				}

				if (itemOkay)
				{
					i++;
				}
			}

			// Third pass drops items that would change nothing: a wax of an already settled state
			// or a wane of an unset one. Normal (0) always counts as set.
			i = 0;
			while (i < _queuedTransitions.Count)
			{
				var item = _queuedTransitions[i];
				if ((HaveActiveState(_activeStates, item.State) && (item.Effect == TransitionEffects.Wax)) ||
				    (!HaveActiveState(_activeStates, item.State) && (item.Effect == TransitionEffects.Wane)))
				{
					_queuedTransitions.Remove(item);
					continue;
				}
				i++;
			}

			// The timer lives only while a transition is running or queued.
			if ((_queuedTransitions.Count == 0) && !_transitionState.HasValue)
			{
				DestroyAnimateTimer();
			}
			else
			{
				CreateAnimateTimer();
			}

			// Starts the next item. A wane removes its flag from the settled states at once and
			// starts the overlay opaque; a wax starts it transparent.
			if (!_transitionState.HasValue && (_queuedTransitions.Count > 0))
			{
				CreateAnimateTimer();

				TransitionQueueItem queueItem = _queuedTransitions[0];
				_queuedTransitions.Remove(queueItem);
				_transitionState = queueItem.State;
				_transitionEffect = queueItem.Effect;
				if (_transitionEffect == TransitionEffects.Wane)
				{
					_activeStates &= ~_transitionState.Value;
					_transitionAlpha = 255;
				}
				else
				{
					_transitionAlpha = 0;
				}
			}
		}

		private void SexyCheckBoxHandleDestroyed(object sender, EventArgs e)
		{
			DestroyAnimateTimer();
			// Detaching itself makes this handler run only once.
			HandleDestroyed -= SexyCheckBoxHandleDestroyed;
		}

		[Flags]
		private enum ActiveStates
		{
			Normal = 0,
			Hot = 1,
			MousePressed = 2,
			SpacePressed = 4,
			EnterPressed = 8,
			Focused = 16,
			Disabled = 32,
			/// <summary>
			/// Combines MousePressed, SpacePressed and EnterPressed; the literal 14 elsewhere tests
			/// for any of them.
			/// </summary>
			Pressed = 14
		}

		private enum TransitionEffects
		{
			Wax,
			Wane
		}

		/// <summary>
		/// As a struct it uses value equality, so Equals and List.Remove match items whose state
		/// and effect are both equal.
		/// </summary>
		private struct TransitionQueueItem
		{
			public TransitionQueueItem(ActiveStates state, TransitionEffects effect)
				: this()
			{
				State = state;
				Effect = effect;
			}

			public TransitionEffects Effect { get; private set; }

			public ActiveStates State { get; private set; }
		}
	}
}
