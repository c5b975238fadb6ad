/*
 * Shows the full text of a tree node in a small borderless topmost window when the node's label
 * runs past the right edge of the tree's client area. The tree view watches mouse moves and
 * creates one tooltip for each hovered clipped node. It closes that tooltip when the pointer is
 * over no node, when the form deactivates or loses focus, or when the tooltip calls back after
 * hiding itself. The tooltip never takes activation and posts mouse and double-click messages to
 * the tree with coordinates converted to the tree's client space, so clicks on it act on the tree.
 * Scrolling moves the tooltip along with its node, while moving or resizing the form, or changing
 * the tree's visibility, hides it.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;
using NotebookDesigners;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.TreeView
{
    /// <summary>
    /// Provides tooltips for treeview node labels when the label is longer than the allotted space.
    /// </summary>
    public class MouseOverTreeView : System.Windows.Forms.TreeView
    {
        public MouseOverTreeView()
        {
            SetStyle(ControlStyles.DoubleBuffer, true);
        }

        protected override void Dispose(bool disposing)
        {
            // Removes the handlers on the owning form before base disposal, so that form no longer
            // calls into this tree through its Deactivate and LostFocus events.
            UnbindEvents();
            base.Dispose(disposing);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods",
            MessageId = "0", Justification = "MouseEventArgs is never null according to R#")]
        protected override void OnMouseDown(MouseEventArgs e)
        {
            // Selects the node under the pointer for every mouse button, right-click included,
            // before the base handling runs; a click on empty space leaves the selection
            // unchanged.
            var info = HitTest(e.Location);
            if (info.Node != null)
            {
                SelectedNode = info.Node;
            }

            base.OnMouseDown(e);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods",
            MessageId = "0", Justification = "MouseEventArgs is never null according to R#")]
        protected override void OnMouseMove(MouseEventArgs e)
        {
            var info = HitTest(e.Location);
            if (info.Node != null)
            {
                // Only acts when the pointer reaches a different node than the one the current
                // tooltip was made for, so moving within one node does not recreate the tooltip.
                if (info.Node != _lastTreeNode)
                {
                    // Closes any tooltip for the previous node; this also clears _lastTreeNode,
                    // which is set again only if a new tooltip is shown.
                    CloseToolTip();
                    // if this node has text that is currently clipped
                    if (info.Node.Bounds.Right > ClientRectangle.Width)
                    {
                        // The pointer must be to the right of the label's left edge, not in the
                        // area to the left of the label.
                        if (info.Node.Bounds.Left < e.X)
                        {
                            var form = FindForm();
                            // No tooltip appears unless the window holding the tree has focus, so
                            // hovering over an inactive window shows nothing.
                            if ((form != null) && form.ContainsFocus)
                            {
                                // Hooks the form's Deactivate and LostFocus handlers, so switching
                                // away from the form closes the tooltip.
                                BindEvents();
                                // create a new tool tip to display the node text
                                _tvt = new MouseOverTreeViewTooltip(info.Node, CloseToolTip);
                                // CloseToolTip was passed as the callback that the tooltip invokes
                                // after hiding itself, which lets this tree close and dispose it
                                // and clear _lastTreeNode.
                                _tvt.Show();
                                _lastTreeNode = info.Node;
                            }
                        }
                    }
                }
            }
            else
            {
                // The pointer is over no node, so any open tooltip goes away.
                CloseToolTip();
            }
            base.OnMouseMove(e);
        }

        protected override void WndProc(ref Message m)
        {
            // we don't much care about erase background anyway
            var messageType = (WindowMessages)m.Msg;
            if (messageType == WindowMessages.EraseBackground)
            {
                // Setting Msg to 0 turns erase-background into a null message before the base
                // handler sees it, so the background is not cleared before painting.
                m.Msg = 0;
            }

            base.WndProc(ref m);

            // when the tree has scrolled, reposition the tooltip
            // ReSharper disable ConditionIsAlwaysTrueOrFalse
            messageType = (WindowMessages)m.Msg;
            // Msg is read again after the base call; an erase-background message is now 0 and
            // cannot match. After a scroll or a wheel turn the node has moved on screen, so the
            // open tooltip follows it.
            if (messageType == WindowMessages.HorizontalScroll || messageType == WindowMessages.VerticalScroll ||
                messageType == WindowMessages.MouseWheel)
            {
                if (_tvt != null)
                {
                    _tvt.Reposition();
                }
            }
            // ReSharper restore ConditionIsAlwaysTrueOrFalse
        }

        private void BindEvents()
        {
            // The flag is set before the form lookup, so later calls do nothing whether or not a
            // form was found.
            if (!_eventsBound)
            {
                _eventsBound = true;

                _parentingForm = FindForm();
                if (_parentingForm != null)
                {
                    _parentingForm.Deactivate += Deactivate;
                    _parentingForm.LostFocus += Deactivate;
                }
            }
        }

        private void CloseToolTip()
        {
            // Can be called when no tooltip is open; it then only clears _lastTreeNode.
            _lastTreeNode = null;
            if (_tvt != null)
            {
                // Close runs the tooltip's OnFormClosed, which unhooks its handlers from this tree
                // and its form before Dispose.
                _tvt.Hide();
                _tvt.Close();
                _tvt.Dispose();
                _tvt = null;
            }
        }

        private void Deactivate(object sender, EventArgs e)
        {
            CloseToolTip();
        }

        private void UnbindEvents()
        {
            // Unhooks only from the form found in BindEvents and then forgets it, so a second call
            // does nothing.
            if (_parentingForm != null)
            {
                _parentingForm.Deactivate -= Deactivate;
                _parentingForm.LostFocus -= Deactivate;

                _parentingForm = null;
            }
        }

        private bool _eventsBound;
        /// <summary>
        /// The node the open tooltip belongs to; it is null when no tooltip is shown.
        /// </summary>
        private TreeNode _lastTreeNode;
        private Form _parentingForm;
        /// <summary>
        /// The open tooltip, or null; there is at most one at a time.
        /// </summary>
        private MouseOverTreeViewTooltip _tvt;
    }

    /// <summary>
    /// A tooltip that displays over a tree node indicating the node's full text.
    /// </summary>
    public sealed class MouseOverTreeViewTooltip
        : Form
    {
        public MouseOverTreeViewTooltip(TreeNode node, ToolTipHiddenDelegate hiddenCallback)
        {
            // A null node throws; a null hiddenCallback is allowed and is skipped by HideTooltip.
            if (node == null)
            {
                throw new ArgumentNullException("node");
            }

            InitializeComponent();

            _hiddenCallback = hiddenCallback;
            _text = node.Text;
            _tv = node.TreeView;
            _node = node;

            if (_tv != null)
            {
                // Hiding or showing the tree hides the tooltip; the handler is removed in
                // OnFormClosed.
                _tv.VisibleChanged += TvVisibleChanged;
            }

            Region region;
            if (_tv != null)
            {
                var form = _tv.FindForm();
                if (form != null)
                {
                    // Moving the form or starting to resize it hides the tooltip, because its
                    // screen position would no longer match the node.
                    form.LocationChanged += FLocationChanged;
                    form.ResizeBegin += FResizeBegin;
                }

                Font = _tv.Font;
                // Places the window over the label, two pixels to its left, converted to screen
                // coordinates because the tooltip is a top-level window.
                Location = _tv.PointToScreen(new Point(node.Bounds.Left - 2, node.Bounds.Top));
                _textColor = _tv.ForeColor;
            }

            using (var graphics = CreateGraphics())
            {
                graphics.TextRenderingHint = TextRenderingHint.SystemDefault;
                // The size is the measured text plus a small margin: a label measuring 120 by 15
                // gives a 125 by 19 window.
                var size = TextRenderer.MeasureText(graphics, _text, Font);
                Width = size.Width + 5;
                Height = size.Height + 4;
            }

            // Keeps the current region so it can be disposed after the rounded one replaces it.
            region = Region;
            // Clips the window to a rounded rectangle of its own size; the native handle is
            // deleted after Region.FromHrgn has been built from it.
            var hrgn = NativeMethods.CreateRoundRectRgn(0, 0, Width, Height, 4 /* rounded rect x radius */,
                4 /* rounded rect y radius */);
            Region = Region.FromHrgn(hrgn);
            NativeMethods.DeleteObject(hrgn);
            if (region != null)
            {
                region.Dispose();
            }
        }

        protected override bool ShowWithoutActivation
        {
            // Showing the tooltip does not take activation from the form, which would otherwise
            // raise the Deactivate handler in the tree that closes it.
            get { return true; }
        }

        public void Reposition()
        {
            // Called after the tree scrolls; _tv and _node are null once the form is closed, so
            // this is valid only while the tooltip is open.
            Location = _tv.PointToScreen(new Point(_node.Bounds.Left - 2, _node.Bounds.Top));
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            base.OnFormClosed(e);

            // Drops the node, tree and callback and unhooks the events, so a closed tooltip holds
            // no references into the tree.
            _node = null;

            if (_tv != null)
            {
                _tv.VisibleChanged -= TvVisibleChanged;
                var form = _tv.FindForm();
                if (form != null)
                {
                    form.LocationChanged -= FLocationChanged;
                    form.ResizeBegin -= FResizeBegin;
                }
            }

            _tv = null;
            _hiddenCallback = null;

            _text = null;
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            // Re-entering the tooltip within the delay cancels a pending hide.
            timer1.Enabled = false;
            base.OnMouseEnter(e);
        }

        [SuppressMessage("Microsoft.Mobility", "CA1601:DoNotUseTimersThatPreventPowerStateChanges",
            Justification = "Timer only used for tool tip hide")]
        protected override void OnMouseLeave(EventArgs e)
        {
            // Leaving starts a 250 ms countdown, after which Timer1Tick hides the tooltip.
            timer1.Interval = 250;
            timer1.Enabled = true;
            base.OnMouseLeave(e);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods",
            MessageId = "0", Justification = "PaintEventArgs is never null according to R#")]
        protected override void OnPaint(PaintEventArgs e)
        {
            // a rounded rect around the control

            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

            // Fills the rounded shape with a horizontal gradient from a darkened white to white,
            // outlined in a darker shade.
            using (var gradient = new LinearGradientBrush(
                ClientRectangle,
                ColorHelper.Darken(Color.White, 32), /* start */
                Color.White, /* end */
                LinearGradientMode.Horizontal))
            {
                using (var pen = new Pen(ColorHelper.Darken(Color.White, 64))) // border color
                {
                    GraphicsHelper.RenderRoundedRect(e.Graphics,
                        new Rectangle(-1, -1, Width, Height),
                        pen,
                        gradient,
                        true /* draw border */,
                        true /* fill inner */,
                        6 /* rounded rect y radius */);
                }
            }

            // Smoothing is reset for the text, which is drawn at (1,1) in the tree's ForeColor.
            e.Graphics.SmoothingMode = SmoothingMode.None;
            e.Graphics.TextRenderingHint = TextRenderingHint.SystemDefault;
            TextRenderer.DrawText(e.Graphics, _text, Font, new Point(1, 1), _textColor);
        }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            // we paint everything in OnPaint, so don't bother painting the background
        }

        protected override void OnShown(EventArgs e)
        {
            // Places the window in the topmost band at its current position.
            NativeMethods.SetWindowPos(Handle, NativeMethods.HWND_TOPMOST, Left, Top, 0, 0,
                19u /* SWP_NOSIZE | SWP_NOMOVE | SWP_NOACTIVATE */);
            base.OnShown(e);
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Susceptible to external exceptions in low resource situations.")]
        protected override void WndProc(ref Message m)
        {
            try
            {
                switch ((WindowMessages)m.Msg)
                {
                    case WindowMessages.LeftButtonDoubleClick:
                    case WindowMessages.RightButtonDoubleClick:
                    case WindowMessages.MiddleButtonDoubleClick:
                    case WindowMessages.XButtonDoubleClick:
                        // tooltip will not forward double click messages, we need to send that one to the treeview
                        var pos = Translate(m.LParam);
                        // The tree's handle is read before HideTooltip, because hiding runs the
                        // owner's callback, which closes this form, and OnFormClosed sets _tv to
                        // null.
                        var tvHandle = _tv.Handle;
                        HideTooltip();
                        NativeMethods.PostMessage(tvHandle, m.Msg, m.WParam, pos);
                        return;
                    case WindowMessages.MouseActivate:
                        // Answering with the cancel-activation result keeps a click from
                        // activating the tooltip window.
                        m.Result = (IntPtr)MouseActivateCancelActivation;
                        return;

                    case WindowMessages.MouseMove:
                    case WindowMessages.LeftButtonDown:
                    case WindowMessages.LeftButtonUp:
                    case WindowMessages.RightButtonDown:
                    case WindowMessages.RightButtonUp:
                    case WindowMessages.MiddleButtonDown:
                    case WindowMessages.MiddleButtonUp:
                    case WindowMessages.XButtonDown:
                    case WindowMessages.XButtonUp:
                    case WindowMessages.MouseHorizontalWheel:
                    case WindowMessages.MouseHover:
                        // tooltip will not forward mouse messages to the parent, we need to send these
                        var lParam = Translate(m.LParam);
                        // Posted with translated coordinates so the tree handles the event as if
                        // the pointer were over it; the return skips the tooltip's own handling.
                        NativeMethods.PostMessage(_tv.Handle, m.Msg, m.WParam, lParam);
                        return;
                }
            }
            catch
            {
                // protect execution
            }

            // If forwarding threw, control reaches here and the message goes to the base handler
            // instead.
            try
            {
                base.WndProc(ref m);
            }
            catch
            {
                // protect execution
            }
        }

        private void FLocationChanged(object sender, EventArgs e)
        {
            // The tooltip's screen position depends on the form's position, so any form move hides
            // it.
            HideTooltip();
        }

        private void FResizeBegin(object sender, EventArgs e)
        {
            HideTooltip();
        }

        private void HideTooltip()
        {
            // Hides first, then lets the owning tree close and dispose this form through the
            // callback.
            Hide();
            if (_hiddenCallback != null)
            {
                _hiddenCallback();
            }
        }

        private void Timer1Tick(object sender, EventArgs e)
        {
            HideTooltip();
        }

        private IntPtr Translate(IntPtr lParam)
        {
            // Takes X from the low 16 bits and Y from the high bits, then maps from tooltip client
            // coordinates to screen coordinates to tree client coordinates and packs the result
            // again. Example: with the tooltip at screen (300,200) and the tree's client origin at
            // (100,150), point (10,5) becomes screen (310,205), then tree (210,55), packed as (55
            // << 16) | 210.
            var x = lParam.ToInt32() & 0xFFFF;
            var y = lParam.ToInt32() >> 16;
            var converted = PointToScreen(new Point(x, y));
            var local = _tv.PointToClient(converted);

            return new IntPtr((local.Y << 16) | (local.X & 0xFFFF));
        }

        private void TvVisibleChanged(object sender, EventArgs e)
        {
            HideTooltip();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed.</param>
        protected override void Dispose(bool disposing)
        {
            // components owns timer1, so disposing it also disposes the timer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        private readonly Color _textColor;
        private ToolTipHiddenDelegate _hiddenCallback;
        private TreeNode _node;
        private string _text;
        private System.Windows.Forms.TreeView _tv;

        #region Component Designer generated code

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// The result returned for mouse-activate messages.
        /// </summary>
        private const int MouseActivateCancelActivation = 3;
        private Timer timer1;

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            timer1 = new Timer(components);
            SuspendLayout();
            // 
            // timer1
            // 
            timer1.Tick += Timer1Tick;
            // 
            // MouseOverTreeViewTooltip
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            AutoValidate = AutoValidate.Disable;
            CausesValidation = false;
            ControlBox = false;
            DoubleBuffered = true;
            Enabled = false;
            FormBorderStyle = FormBorderStyle.None;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "MouseOverTreeViewTooltip";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            ResumeLayout(false);
        }

        #endregion
    }
}
