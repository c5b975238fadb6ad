/*
 * Provides an abstract Windows Forms control that animates changes between visual states such as
 * hot, pressed, focused and disabled, and shows a delayed markup tooltip on hover. Input and focus
 * events call AddTransitionTo or RemoveTransitionFrom. These either reverse the running transition
 * in place or queue a Wax or Wane item, and ReviewQueuedTransitions then prunes the queue and
 * starts the next item. A 20 ms timer moves TransitionAlpha toward 255 or 0; when it arrives, the
 * tick commits the state bit into ActiveState and reviews the queue again. Derived classes paint
 * from ActiveState, CurrentTransitionState and TransitionAlpha, and supply DoLayout,
 * InvalidateSizeCalculation and the tooltip glyph.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;

namespace GarbeNix.UI.CommandLinks
{
    using GarbeNix.UI.ToolTip;

    public abstract class CommandLinkBase: Control
    {
        /// <summary>
        /// Combined as bit flags in ActiveState. Normal and None are both 0, so HaveActiveState
        /// with either is true for any combination.
        /// </summary>
        [Flags]
        [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "The name normal more correctly represents the zero value.")]
        protected enum ActiveStates
        {
            None = 0,
            Normal = 0,
            Hot = 1,
            MousePressed = 2,
            SpacePressed = 4,
            EnterPressed = 8,
            Focused = 16,
            Disabled = 32,
            ButtonHot = 64,
            ButtonPressed = 128,
            MouseDown = 256,
            MouseUp = 512,
            MousePressedOutside = 1024,
            ButtonPressedOutside = 2048,
            /// <summary>
            /// Pressed is 14 (8+4+2), so a test against it uses &amp; &gt; 0 to mean any one of the
            /// three press sources rather than all of them.
            /// </summary>
            Pressed = EnterPressed + SpacePressed + MousePressed
        }

        /// <summary>
        /// Wax fades a state in, with alpha rising to 255; Wane fades it out, with alpha falling to
        /// 0.
        /// </summary>
        protected enum TransitionEffect
        {
            Wax,
            Wane
        }

        /// <summary>
        /// Ticks every 20 ms while the handle exists, even when idle; an idle tick leaves the alpha
        /// unchanged and so triggers no repaint.
        /// </summary>
        private readonly Timer _animateTimer;
        private readonly IContainer components;
        /// <summary>
        /// When true, gaining or losing focus no longer drives the Focused transition, but
        /// SelectHighlight and DeselectHighlight still do.
        /// </summary>
        private bool _inhibitFocusRect;
        private string _toolTipText;
        /// <summary>
        /// Created on mouse enter only when tooltip text is set, and null whenever no tooltip is
        /// pending.
        /// </summary>
        private Timer _tooltipDelayTimer;
        private ToolTipWindow _toolTipWindow;

        [SuppressMessage("Microsoft.Mobility", "CA1601:DoNotUseTimersThatPreventPowerStateChanges", Justification = "Timer only active when animating")]
        protected CommandLinkBase()
        {
            this.CurrentTransitionEffect = TransitionEffect.Wane;
            this.CurrentTransitionState = ActiveStates.Normal;
            this.ActiveState = ActiveStates.Normal;

            this.components = new Container();
            // Created inside components so that Dispose releases it together with the tooltip
            // delay timer.
            this._animateTimer = new Timer(this.components);
            this._animateTimer.Tick += new EventHandler(this.AnimateTimerTick);
            this._animateTimer.Enabled = true;
            this._animateTimer.Interval = 20;
            this.HandleDestroyed += new EventHandler(this.CommandLinkBaseHandleDestroyed);
            // Setting BackColor to Color.Transparent below throws unless this style is enabled
            // first.
            this.SetStyle(ControlStyles.SupportsTransparentBackColor, true);

            this.TabStop = true;
            this.DoubleBuffered = true;
            this.BackColor = Color.Transparent;
        }

        public sealed override Color BackColor
        {
            get
            {
                return base.BackColor;
            }

            set
            {
                base.BackColor = value;
            }
        }

        [Description("Whether to ignore the focus of the control when drawing the focus rect.")]
        public bool FocusRectInhibited
        {
            get
            {
                return this._inhibitFocusRect;
            }

            set
            {
                this._inhibitFocusRect = value;
                this.Invalidate();
            }
        }

        public string ToolTipText
        {
            get
            {
                return this._toolTipText;
            }

            set
            {
                this._toolTipText = value;
            }
        }

        /// <summary>
        /// Committed states. A bit is added only when its wax finishes and is removed as soon as
        /// its wane starts.
        /// </summary>
        protected ActiveStates ActiveState { get; set; }

        protected TransitionEffect CurrentTransitionEffect { get; set; }

        /// <summary>
        /// The state currently being animated, or null when no transition is running.
        /// </summary>
        protected ActiveStates? CurrentTransitionState { get; set; }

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
        /// Opacity, from 0 to 255, at which derived classes draw the animating state over the
        /// committed one.
        /// </summary>
        protected int TransitionAlpha { get; set; }

        /// <summary>
        /// False in a Remote Desktop session; the tick then uses a step of 512, so any transition
        /// completes in one tick.
        /// </summary>
        private static bool Animate
        {
            get
            {
                return !SystemInformation.TerminalServerSession;
            }
        }

        public void DeselectHighlight()
        {
            this.RemoveTransitionFrom(ActiveStates.Focused);
        }

        public void SelectHighlight()
        {
            this.AddTransitionTo(ActiveStates.Focused);
        }

        /// <summary>
        /// True only when every bit of state is set. For example, states Hot|Focused (17) with
        /// Focused gives true, but Pressed (14) with only MousePressed set gives false.
        /// </summary>
        protected static bool HaveActiveState(ActiveStates states, ActiveStates state)
        {
            return (states & state) == state;
        }

        protected void AddTransitionTo(ActiveStates state)
        {
            if (this.CurrentTransitionState != null)
            {
                if (this.CurrentTransitionEffect == TransitionEffect.Wane)
                {
                    // The same state is already fading out, so it is turned around from its
                    // current alpha instead of queuing a new item.
                    if (this.CurrentTransitionState.Value == state)
                    {
                        this.CurrentTransitionEffect = TransitionEffect.Wax;
                        return;
                    }
                }
                else
                {
                    // The same state is already fading in, so there is nothing to add.
                    if (this.CurrentTransitionState.Value == state)
                    {
                        return;
                    }
                }
            }

            // Otherwise the wax waits in the queue. The review may cancel it, drop it as a
            // duplicate or as already done, or start it at once when idle.
            this.transitionQueue.Add(new TransitionQueueItem(state, TransitionEffect.Wax));
            this.ReviewQueuedTransitions();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (this.components != null)
                {
                    // The handler is detached before components is disposed; disposing components
                    // also disposes both timers.
                    this._animateTimer.Tick -= new EventHandler(this.AnimateTimerTick);
                    this.components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        protected override void OnEnabledChanged(EventArgs e)
        {
            if (this.Enabled)
            {
                this.RemoveTransitionFrom(ActiveStates.Disabled);
            }
            else
            {
                this.AddTransitionTo(ActiveStates.Disabled);
            }

            base.OnEnabledChanged(e);
        }

        protected override void OnGotFocus(EventArgs e)
        {
            if (!this._inhibitFocusRect)
            {
                this.AddTransitionTo(ActiveStates.Focused);
            }
            
            base.OnGotFocus(e);
        }

        /// <summary>
        /// Detaching and then attaching keeps exactly one subscription of each handler when a
        /// handle is recreated after CommandLinkBaseHandleDestroyed detached them, and the timer is
        /// re-enabled.
        /// </summary>
        protected override void OnHandleCreated(EventArgs e)
        {
            this._animateTimer.Tick -= new EventHandler(this.AnimateTimerTick);
            this._animateTimer.Tick += new EventHandler(this.AnimateTimerTick);
            this._animateTimer.Enabled = true;
            this.HandleDestroyed -= new EventHandler(this.CommandLinkBaseHandleDestroyed);
            this.HandleDestroyed += new EventHandler(this.CommandLinkBaseHandleDestroyed);
            base.OnHandleCreated(e);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "KeyEventArgs is never null according to R#")]
        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Space)
            {
                this.AddTransitionTo(ActiveStates.SpacePressed);
            }

            base.OnKeyDown(e);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "KeyPressEventArgs is never null according to R#")]
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            // Enter raises Click on the key press itself and marks the key handled. Space instead
            // clicks on release.
            if (e.KeyChar == '\r')
            {
                e.Handled = true;
                this.OnClick(EventArgs.Empty);
            }

            base.OnKeyPress(e);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "KeyEventArgs is never null according to R#")]
        protected override void OnKeyUp(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Space)
            {
                // Space release ends the pressed look and then raises Click.
                this.RemoveTransitionFrom(ActiveStates.SpacePressed);
                this.OnClick(EventArgs.Empty);
            }

            base.OnKeyUp(e);
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            this.InvalidateSizeCalculation();
            this.DoLayout();
            base.OnLayout(levent);
        }

        protected override void OnLostFocus(EventArgs e)
        {
            if (!this._inhibitFocusRect)
            {
                this.RemoveTransitionFrom(ActiveStates.Focused);
            }

            base.OnLostFocus(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            this.AddTransitionTo(ActiveStates.MousePressed);
            base.OnMouseDown(e);
        }

        [SuppressMessage("Microsoft.Mobility", "CA1601:DoNotUseTimersThatPreventPowerStateChanges", Justification = "Timer only used for tooltip show")]
        protected override void OnMouseEnter(EventArgs e)
        {
            this.AddTransitionTo(ActiveStates.Hot);
            // At most one delay timer exists at a time. Nothing is scheduled when there is no
            // tooltip text.
            if (this._tooltipDelayTimer == null && !string.IsNullOrEmpty(this._toolTipText))
            {
                this._tooltipDelayTimer = new Timer(this.components);
                this._tooltipDelayTimer.Interval = 500;
                this._tooltipDelayTimer.Tick += this.TooltipTimerTick;
                this._tooltipDelayTimer.Enabled = true;
            }

            base.OnMouseEnter(e);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            this.RemoveTransitionFrom(ActiveStates.Hot);
            // Leaving cancels a pending tooltip and closes one already shown.
            this.DisableTooltipTimer();
            base.OnMouseLeave(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            this.RemoveTransitionFrom(ActiveStates.MousePressed);
            base.OnMouseUp(e);
        }

        protected override void OnResize(EventArgs e)
        {
            this.DoLayout();
            base.OnResize(e);
        }

        protected void RemoveTransitionFrom(ActiveStates state)
        {
            // The same state is fading in right now, so it is reversed in place. Every other case,
            // including when no transition is running, goes through the queue.
            if (this.CurrentTransitionState != null && this.CurrentTransitionEffect == TransitionEffect.Wax && this.CurrentTransitionState.Value == state)
            {
                this.CurrentTransitionEffect = TransitionEffect.Wane;
            }
            else
            {
                this.transitionQueue.Add(new TransitionQueueItem(state, TransitionEffect.Wane));
                this.ReviewQueuedTransitions();
            }
        }

        /// <summary>
        /// Prunes the queue in three passes and then, if no transition is running, starts the first
        /// remaining item. It runs after each enqueue and after each finished transition.
        /// </summary>
        protected void ReviewQueuedTransitions()
        {
            // First pass: a wax and a wane for the same state cancel out. For example, [Hot Wax,
            // Focused Wax, Hot Wane] leaves [Focused Wax].
            for (int i = 0; i < this.transitionQueue.Count; )
            {
                TransitionQueueItem queueItem = this.transitionQueue[i];
                bool canRemove = true;
                for (int j = 0; j < this.transitionQueue.Count; j++)
                {
                    if (j != i)
                    {
                        var compareQueueItem = this.transitionQueue[j];
                        if (queueItem.State == compareQueueItem.State && queueItem.Effect != compareQueueItem.Effect)
                        {
                            // Remove deletes the first item whose State and Effect are equal, by
                            // default struct equality. i is not advanced because the list has
                            // shifted.
                            this.transitionQueue.Remove(queueItem);
                            this.transitionQueue.Remove(compareQueueItem);
                            canRemove = false;
                            break;
                        }
                    }
                }

                if (canRemove)
                {
                    ++i;
                }
            }

            // Second pass: keeps one copy of each identical item.
            for (var i = 0; i < this.transitionQueue.Count; )
            {
                var queueItem = this.transitionQueue[i];
                bool canRemove = true;
                for (int j = 0; j < this.transitionQueue.Count; j++)
                {
                    if (j != i)
                    {
                        var compareQueueItem = this.transitionQueue[j];
                        if (Equals(queueItem, compareQueueItem))
                        {
                            this.transitionQueue.Remove(compareQueueItem);
                            canRemove = false;
                            break;
                        }
                    }
                }

                if (canRemove)
                {
                    ++i;
                }
            }

            // Third pass: drops items that would change nothing, such as a wax of a state already
            // in ActiveState or a wane of one not in it.
            for (var i = 0; i < this.transitionQueue.Count; )
            {
                var queueItem = this.transitionQueue[i];
                if ((HaveActiveState(this.ActiveState, queueItem.State) && queueItem.Effect == TransitionEffect.Wax) || (!HaveActiveState(this.ActiveState, queueItem.State) && queueItem.Effect == TransitionEffect.Wane))
                {
                    this.transitionQueue.Remove(queueItem);
                }
                else
                {
                    ++i;
                }
            }

            if (this.CurrentTransitionState == null && this.transitionQueue.Count > 0)
            {
                var queueItem = this.transitionQueue[0];
                this.transitionQueue.Remove(queueItem);
                this.CurrentTransitionState = queueItem.State;
                this.CurrentTransitionEffect = queueItem.Effect;
                if (this.CurrentTransitionEffect == TransitionEffect.Wane)
                {
                    // A wane removes the bit at its start and sets alpha to 255. The committed
                    // drawing then lacks the state, and the overlay that shows it fades from full
                    // opacity.
                    this.ActiveState = this.ActiveState & ~this.CurrentTransitionState.Value;
                    this.TransitionAlpha = 255;
                }
                else
                {
                    this.TransitionAlpha = 0;
                }
            }
        }

        /// <summary>
        /// Advances the running transition by one step. For example, a plain Hot wax at step 16
        /// runs 0, 16 … 240, then 256, which is clamped to 255 on the 16th tick (about 320 ms). At
        /// step 48 the same wax ends on the 6th tick at 288.
        /// </summary>
        private void AnimateTimerTick(object sender, EventArgs e)
        {
            int startingAlpha = this.TransitionAlpha;
            if (this.CurrentTransitionState != null)
            {
                int alphaStep = 16;
                // Fades out, focus changes, presses and transitions with others waiting all use
                // the faster step.
                if (this.CurrentTransitionEffect == TransitionEffect.Wane || HaveActiveState(this.CurrentTransitionState.Value, ActiveStates.Focused) || (this.CurrentTransitionState.Value & ActiveStates.Pressed) > 0 || (this.CurrentTransitionState.Value & ActiveStates.ButtonPressed) > 0 || this.transitionQueue.Count > 0)
                {
                    alphaStep = 48;
                }

                if (!Animate)
                {
                    alphaStep = 512;
                }

                if (this.CurrentTransitionEffect == TransitionEffect.Wax)
                {
                    this.TransitionAlpha += alphaStep;
                    // On completion the bit is committed, the current state is cleared so the
                    // review can start the next queued item, and alpha stays at 255.
                    if (this.TransitionAlpha >= 255)
                    {
                        this.TransitionAlpha = 255;
                        this.ActiveState |= this.CurrentTransitionState.Value;
                        this.CurrentTransitionState = null;
                        this.ReviewQueuedTransitions();
                    }
                }
                else
                {
                    this.TransitionAlpha -= alphaStep;
                    if (this.TransitionAlpha <= 0)
                    {
                        this.TransitionAlpha = 0;
                        this.ActiveState = this.ActiveState & ~this.CurrentTransitionState.Value;
                        this.CurrentTransitionState = null;
                        this.ReviewQueuedTransitions();
                    }
                }
            }

            // Repaints only when the alpha moved, so idle ticks cause no painting.
            if (startingAlpha != this.TransitionAlpha)
            {
                this.Invalidate();
            }
        }

        /// <summary>
        /// Stops animating while the control has no handle; OnHandleCreated reattaches both
        /// handlers.
        /// </summary>
        private void CommandLinkBaseHandleDestroyed(object sender, EventArgs e)
        {
            this._animateTimer.Tick -= new EventHandler(this.AnimateTimerTick);
            this._animateTimer.Enabled = false;
            this.HandleDestroyed -= new EventHandler(this.CommandLinkBaseHandleDestroyed);
        }

        /// <summary>
        /// Cancels the delay timer and closes any shown tooltip window. It is called on mouse leave
        /// and at the start of each tooltip tick.
        /// </summary>
        private void DisableTooltipTimer()
        {
            {
                if (this._tooltipDelayTimer != null)
                {
                    this._tooltipDelayTimer.Tick -= TooltipTimerTick;
                    this._tooltipDelayTimer.Enabled = false;
                    this._tooltipDelayTimer.Dispose();
                    this._tooltipDelayTimer = null;
                }

                if (this._toolTipWindow != null)
                {
                    this._toolTipWindow.Hide();
                    this._toolTipWindow.Dispose();
                    this._toolTipWindow = null;
                }
            }
        }

        private void TooltipTimerTick(object sender, EventArgs e)
        {
            // Disposing the delay timer first makes each hover show the tooltip at most once.
            this.DisableTooltipTimer();

            // The heading is built from the control's Text, and the tooltip text is escaped before
            // it is placed in the markup.
            this._toolTipWindow = ToolTipWindowFactory.CreateMarkupToolTip(
                ToolTipWindowFactory.Heading(this.Text, true) + "<br/>" + ToolTipWindowFactory.EscapeText(this._toolTipText),
                this,
                this.ToolTipGlyph,
                0,
                null,
                false,
                ToolTipWindowAnchorType.BottomTopCentered);

            this._toolTipWindow.Show();
        }

        /// <summary>
        /// Glyph shown in the tooltip; it may be null.
        /// </summary>
        protected abstract Image ToolTipGlyph { get; }

        /// <summary>
        /// Called on every resize and layout event.
        /// </summary>
        protected abstract void DoLayout();

        /// <summary>
        /// Called before DoLayout on each layout event.
        /// </summary>
        protected abstract void InvalidateSizeCalculation();


        #region TransitionQueue structure

            [SuppressMessage("Microsoft.Performance", "CA1815:OverrideEqualsAndOperatorEqualsOnValueTypes", Justification = "Struct is never compared")]
        protected struct TransitionQueueItem
            {
                public TransitionQueueItem(ActiveStates state, TransitionEffect effect) : this()
                {
                    this.State = state;
                    this.Effect = effect;
                }

                public TransitionEffect Effect { get; private set; }
                public ActiveStates State { get; private set; }
            }

        #endregion

        #region TransitionQueue Property

            /// <summary>
            /// Pending transitions in arrival order; item 0 starts next.
            /// </summary>
            private readonly List<TransitionQueueItem> transitionQueue = new List<TransitionQueueItem>();

        #endregion

    }
}
