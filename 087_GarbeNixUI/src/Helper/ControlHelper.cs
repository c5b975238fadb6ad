namespace GarbeNix.UI.Helper
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Drawing;
    using System.Security.Permissions;
    using System.Windows.Forms;

    /// <summary>
    /// Extension helpers for Windows Forms controls; apart from WaitForControlCreate, each method
    /// treats a null target or graphics as a no-op.
    /// </summary>
    public static class ControlHelper
    {
        #region Constants

        /// <summary>
        /// WM_SETREDRAW = {0x000B}
        /// </summary>
        private const int WmSetRedraw = 0x000B;

        #endregion Constants

        #region Methods

        /// <summary>
        /// Gets the control's location relative to its parent <see cref="Form"/>.
        /// </summary>
        /// <param name="control">The control to get the location.</param>
        /// <returns>
        /// The <see cref="Point" /> representing the location relative to the parent <see cref="Form"/>
        /// </returns>
        public static Point ClientLocation(this Control control)
        {
            // Sums Location offsets up the parent chain, stopping below the first Form, so the
            // result is in that form's client coordinates. A control with no Form ancestor gets
            // its offset from the top-level control.
            var pt = new Point(0, 0);

            // for each parent control...
            while (control != null && !(control is Form))
            {
                // offset the new point by the control's offset
                pt.Offset(control.Location);
                control = control.Parent;
            }

            return pt;
        }

        /// <summary>
        /// Gets the auto scale mode font size factor.
        /// </summary>
        /// <param name="target">The target.</param>
        /// <param name="graphics">The graphics.</param>
        /// <returns>A <see langword="float" /> value object that represents the graphics DPI font scaling for the given target control.</returns>
        public static float GetAutoScaleModeFontSizeFactor(this Control target, Graphics graphics)
        {
            if (graphics == null)
            {
                return 1;
            }

            // Bit of a special case here due to piss-poor WinForm autoscaling 96DPI bug (rounds to 88). 
            // In reality, if we have a parent that's already autoscaling, then we don't want to scale it!
            if (target.GetParentAutoScaleMode() != AutoScaleMode.None)
            {
                return 1;
            }

            // Any DPI other than 96 scales by 88/DPI, so 120 DPI gives 88 / 120 = 0.733. At 96 DPI
            // the factor stays 1, not 88 / 96.
            if (Math.Abs(graphics.DpiY - 96f) >= float.Epsilon)
            {
                return 88.0f / graphics.DpiY;
            }

            return 1;
        }

        /// <summary>
        /// Gets the parent's auto scale mode.
        /// </summary>
        /// <param name="target">The target.</param>
        /// <returns>The <see cref="AutoScaleMode" /> type.</returns>
        public static AutoScaleMode GetParentAutoScaleMode(this Control target)
        {
            var parentAutoScaleMode = AutoScaleMode.Inherit;
            Control parentAutoScale = target;

            // Walks upward until a UserControl or Form sets a mode other than Inherit. Other
            // control types keep the mode at Inherit, so the walk moves past them.
            while (parentAutoScale != null && parentAutoScaleMode == AutoScaleMode.Inherit)
            {
                var userControl = parentAutoScale as UserControl;
                if (userControl != null)
                {
                    // A tag of this type reports Font, so callers treat the subtree as already
                    // scaled and skip manual scaling.
                    if (parentAutoScale.Tag is AutoScaleInhibitTag)
                    {
                        return AutoScaleMode.Font;
                    }

                    parentAutoScaleMode = userControl.AutoScaleMode;
                }
                else
                {
                    var frm = parentAutoScale as Form;
                    if (frm != null)
                    {
                        if (parentAutoScale.Tag is AutoScaleInhibitTag)
                        {
                            return AutoScaleMode.Font;
                        }

                        parentAutoScaleMode = frm.AutoScaleMode;
                    }
                }

                if (parentAutoScaleMode == AutoScaleMode.Inherit)
                {
                    parentAutoScale = parentAutoScale.Parent;
                }
            }

            // Running off the top of the chain with everything on Inherit is reported as Font, not
            // None.
            if (parentAutoScale == null)
            {
                return AutoScaleMode.Font;
            }

            return parentAutoScaleMode;
        }

        /// <summary>
        /// Invokes an action safely. 
        /// </summary>
        /// <param name="target">The target control.</param>
        /// <param name="action">The action to perform safely.</param>
        public static void InvokeSafe(this Control target, Action action)
        {
            if (target == null)
            {
                return;
            }

            // Invoke blocks until the action has run on the UI thread. The two exception types are
            // swallowed, so a call on a control that is disposed, has no handle, or whose UI
            // thread is gone is silently dropped.
            try
            {
                target.Invoke(action);
            }
            catch (InvalidOperationException)
            {
            }
            catch (InvalidAsynchronousStateException)
            {
            }
        }

        /// <summary>
        /// Invokes a void delegate safely. 
        /// </summary>
        /// <param name="target">The target control.</param>
        /// <param name="method">The delegate to perform safely.</param>
        public static void InvokeSafe(this Control target, Delegate method)
        {
            if (target == null)
            {
                return;
            }

            // Same rules as the Action overload; the delegate is invoked with no arguments.
            try
            {
                target.Invoke(method);
            }
            catch (InvalidOperationException)
            {
            }
            catch (InvalidAsynchronousStateException)
            {
            }
        }

        /// <summary>
        /// Performs "manual" autoscaling for a target <see cref="Control"/> with the given graphics DPI.
        /// </summary>
        /// <param name="target">The target control.</param>
        /// <param name="graphics">The graphics DPI value.</param>
        public static void ManualAutoScale(this Control target, Graphics graphics)
        {
            if (graphics == null || target == null)
            {
                return;
            }

            // Layout is suspended so that changing Location and Size does not trigger layout
            // passes part-way through scaling.
            target.SuspendLayout();

            // Scales up by DPI / 96, so 144 DPI gives 1.5 and a location of (10, 20) becomes (15,
            // 30). The int casts truncate, so repeated calls compound the scaling and add rounding
            // drift.
            float scaleFactor = graphics.DpiY / 96f;
            target.Location = new Point((int)(target.Location.X * scaleFactor), (int)(target.Location.Y * scaleFactor));
            // Auto-sized controls compute their own size, so only their position is scaled.
            if (!target.AutoSize)
            {
                target.Size = new Size((int)(target.Size.Width * scaleFactor), (int)(target.Size.Height * scaleFactor));
            }

            foreach (Control control in target.Controls)
            {
                ManualAutoScale(control, graphics);
            }

            // scale ToolStripItem's too.
            var ts = target as ToolStrip;
            if (ts != null)
            {
                // ToolStrip items are not in Controls, so the recursion above never reaches them.
                foreach (ToolStripItem tsi in ts.Items)
                {
                    tsi.Size = new Size((int)(tsi.Size.Width * scaleFactor), (int)(tsi.Size.Height * scaleFactor));
                }
            }

            // Passing false skips an immediate layout pass when layout resumes.
            target.ResumeLayout(false);
        }

        /// <summary>
        /// Resumes drawing of the target control.
        /// </summary>
        /// <param name="target">The target.</param>
        public static void ResumeDrawing(this Control target)
        {
            ResumeDrawing(target, true);
        }

        /// <summary>
        /// Resumes drawing of the target control.
        /// </summary>
        /// <param name="target">The target.</param>
        /// <param name="redraw">if set to <see langword="true" /> [redraw].</param>
        [SuppressMessage(
            "Microsoft.Usage",
            "CA1806:DoNotIgnoreMethodResults",
            MessageId = "GarbeNix.UI.Helper.NativeMethods.SendMessage(System.IntPtr,System.Int32,System.Int32,System.Int32)",
            Justification = "There is nothing different that the function could do if the SendMessage operation fails.")]
        public static void ResumeDrawing(this Control target, bool redraw)
        {
            if (target == null)
            {
                return;
            }

            // Reading Handle creates the handle if it does not exist yet. Calls must be paired
            // with SuspendDrawing, or the control stays frozen.
            if (NativeMethods.IsAvailable)
            {
                NativeMethods.SendMessage(target.Handle, WmSetRedraw, 1, 0);
            }

            if (redraw)
            {
                // Refresh repaints everything that changed while drawing was switched off.
                target.Refresh();
            }
        }

        /// <summary>
        /// Suspends the drawing.
        /// </summary>
        /// <param name="target">The target.</param>
        [SuppressMessage(
            "Microsoft.Usage",
            "CA1806:DoNotIgnoreMethodResults",
            MessageId = "GarbeNix.UI.Helper.NativeMethods.SendMessage(System.IntPtr,System.Int32,System.Int32,System.Int32)",
            Justification = "There is nothing different that the function could do if the SendMessage operation fails.")]
        public static void SuspendDrawing(this Control target)
        {
            if (target == null)
            {
                return;
            }

            // While redraw is off, the window ignores paint requests until ResumeDrawing is
            // called.
            if (NativeMethods.IsAvailable)
            {
                NativeMethods.SendMessage(target.Handle, WmSetRedraw, 0, 0);
            }
        }

        /// <summary>
        /// Waits the for control create.
        /// </summary>
        /// <param name="target">The target.</param>
        /// <exception cref="System.ArgumentNullException">Target cannot be null.</exception>
        public static void WaitForControlCreate(this Control target)
        {
            if (target == null)
            {
                throw new ArgumentNullException("target");
            }

            if (!target.IsDisposed)
            {
                // Wait for handle creation
                int i = 0;
                // Polls every 25 ms for at most 200 tries, about 5 seconds, then returns even if
                // no handle exists. It blocks the calling thread, so calling it on the UI thread
                // cannot see the handle appear.
                while (!target.IsHandleCreated && i < 200)
                {
                    System.Threading.Thread.Sleep(25);
                    i++;

                    // Stops early once the control is disposed, since its handle will never be
                    // created.
                    if (target.IsDisposed)
                    {
                        break;
                    }
                }
            }
        }

        #endregion Methods
    }
}
