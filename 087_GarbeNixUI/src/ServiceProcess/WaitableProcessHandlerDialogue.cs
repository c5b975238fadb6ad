/*
 * Shows a small modal form with a wait pointer, the process title and its latest status while the
 * process runs on a separate STA thread. Run subscribes to the process's status and progress
 * events and then blocks in ShowDialog. OnShown starts the worker, whose handlers marshal updates
 * back to the UI thread. The dialog closes in one of two ways. Either the worker finishes and
 * closes the form, or Cancel or Escape ends the worker and stores an aborted response. Run then
 * unsubscribes and returns whichever response was stored last. The borderless form can be dragged
 * with the left mouse button.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using GarbeNix.Common.Events;
using GarbeNix.Common.Helper;
using GarbeNix.Common.ServiceProcess;
using GarbeNix.UI.CommandLinks;
using GarbeNix.UI.DisplayElements;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.ServiceProcess
{
    /// <summary>
    /// A dialogue that runs a waitable process on a background thread while showing a wait pointer.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Waitable", Justification = "Spelling is correct.")]
    public class WaitableProcessHandlerDialogue<TRequest, TResponse> : SmoothBorderForm
    {
        readonly IWaitableProcess<TRequest, TResponse> _process;
        readonly string _processBrief;

        /// <summary>
        /// Mouse position inside the form where a drag began, used as the fixed offset while
        /// moving.
        /// </summary>
        Point _loc;
        bool _moving;
        bool _processCancelled;
        /// <summary>
        /// Latest status text from the process; it stays null until the first update, and only then
        /// is a second line painted.
        /// </summary>
        string _processStatus;
        TRequest _requestObject;
        /// <summary>
        /// Written by the worker thread or by the cancel path and read by Run after ShowDialog
        /// returns.
        /// </summary>
        WaitableProcessResponse<TResponse> _response;
        Thread _thread;

        private IContainer components;
        private CommandLinkControl _cancelButton;
        private WaitPointer _waitPointer;

        /// <summary>
        /// Instantiates a new instance of the <see cref="WaitableProcessHandlerDialogue{TRequest,TResponse}"/> control.
        /// </summary>
        public WaitableProcessHandlerDialogue(IWaitableProcess<TRequest, TResponse> process)
        {
            if (process == null) throw new ArgumentNullException("process");

            _process = process;
            InitializeComponent();

            KeyPreview = true;
            DoubleBuffered = true;
            _processBrief = process.ProcessTitle;

            // A hidden cancel button is also shrunk to width 1 with no margin, so it takes almost
            // no room in the layout.
            if (!process.CanCancel)
            {
                _cancelButton.Visible = false;
                _cancelButton.Width = 1;
                _cancelButton.Margin = new Padding(0);
            }

            if (process.ShouldShowImmediately)
                SetInvisible(false);

            Invalidate();
        }

        /// <summary>
        /// Runs the process within the dialogue.
        /// </summary>
        public WaitableProcessResponse<TResponse> Run(TRequest requestObject, IWin32Window owner)
        {
            _requestObject = requestObject;
            // Handlers are attached before ShowDialog so that no update from the worker started in
            // OnShown is missed.
            _process.StatusUpdated += ProcessStatusUpdated;
            _process.ProgressUpdated += ProcessProgressUpdated;

            if (_process.ShowsProgress) _waitPointer.ProgressSegmentShown = true;

            DialogResult dr = ShowDialog(owner);
            _process.ProgressUpdated -= ProcessProgressUpdated;
            _process.StatusUpdated -= ProcessStatusUpdated;
            return _response;
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "KeyEventArgs is never null according to R#")]
        protected override void OnKeyUp(KeyEventArgs e)
        {
            // The flag is set after the cancel call, so repeated Escape presses do not cancel
            // twice.
            if (_process.CanCancel && !_processCancelled && e.KeyCode == Keys.Escape)
            {
                CancelButtonClick(null, null);
                _processCancelled = true;
            }

            base.OnKeyUp(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (e == null) throw new ArgumentNullException("e");

            if (e.Button == MouseButtons.Left)
            {
                _moving = true;
                _loc = e.Location;
                Capture = true;
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (e == null) throw new ArgumentNullException("e");

            base.OnMouseMove(e);

            if (_moving && e.Button == MouseButtons.Left)
            {
                // Moves the form by the cursor's offset from the drag start; with _loc (100,40)
                // and the cursor at (110,35), the form moves 10 right and 5 up.
                Location = new Point(Location.X + e.X - _loc.X, Location.Y + e.Y - _loc.Y);
            }
            else
            {
                _moving = false;
                Capture = false;
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            if (e == null) throw new ArgumentNullException("e");

            base.OnMouseUp(e);

            if (e.Button == MouseButtons.Left)
            {
                _moving = false;
                Capture = false;
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "PaintEventArgs is never null according to R#")]
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            using (Font briefFont = new Font("Segoe UI", 10, FontStyle.Bold))
            using (Font statusFont = new Font("Segoe UI", 9))
            {
                // Text fills the gap between the wait pointer and the cancel button, minus 24 px.
                // With the designer layout this is 395 - 80 - 24 = 291. When the button is hidden,
                // the gap runs to the form's edge.
                float maxWidth = _cancelButton.Visible ? _cancelButton.Left - _waitPointer.Right - 24f : 
                                                         Width - _waitPointer.Right - 24f;
                SizeF processSize;
                float processHeight = 0;
                SizeF statusSize;
                float processLeft;

                processSize = e.Graphics.MeasureString(_processBrief, briefFont, new SizeF(maxWidth, 0));
                processHeight += processSize.Height;

                if (!string.IsNullOrEmpty(_processStatus))
                {
                    // The status may use the height left after the title and a 12 px allowance.
                    statusSize = e.Graphics.MeasureString(_processStatus, statusFont, new SizeF(maxWidth, Height - 12f - processHeight));
                    processHeight += statusSize.Height;
                    processHeight += 2;

                    // Centres the title and status block vertically. For example, if Height is 89,
                    // the title is 19 and the status is 16, the block is 37 high, so it starts at
                    // (89 - 37) / 2 = 26.
                    processLeft = (Height - processHeight) / 2f;
                    RectangleF rf = new RectangleF(_waitPointer.Right + 12f, processLeft, maxWidth, processSize.Height);
                    e.Graphics.DrawString(_processBrief, briefFont, Brushes.Black, rf);

                    rf = new RectangleF(_waitPointer.Right + 12f, processLeft + processSize.Height + 2, maxWidth, statusSize.Height);
                    e.Graphics.DrawString(_processStatus, statusFont, Brushes.Black, rf);
                }
                else
                {
                    RectangleF rf = new RectangleF(_waitPointer.Right + 12f, (Height - processHeight) / 2f, maxWidth, processHeight);
                    e.Graphics.DrawString(_processBrief, briefFont, Brushes.Black, rf);
                }
            }
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);

            // Focus lets key presses, previewed by the form, reach OnKeyUp so Escape can cancel.
            Focus();

            // The worker starts only once the form is shown, so its closing call always finds a
            // visible dialog.
            _thread = new Thread(RunThreadProc);
            _thread.SetApartmentState(ApartmentState.STA);
            _thread.Start();
        }

        void CancelButtonClick(object sender, EventArgs e)
        {
            // Before OnShown there is no worker, so a cancel request is ignored.
            if (_thread == null) return;

            // Repeats SafeAbort and waits up to 50 ms each time until the worker has ended. Only
            // then is the aborted response stored, so the worker cannot overwrite it afterwards.
            do
            {
                _thread.SafeAbort();
            }
            while (!_thread.Join(50));

            _response = WaitableProcessResponseFactory.GetAbortedResponse<TResponse>();
            _process.Cancel();
            Close();
        }

        void ProcessProgressUpdated(object sender, ProgressEventArgs e)
        {
            // On a background thread this re-enters itself through the UI thread; on the UI thread
            // it updates the pointer's progress.
            if (InvokeRequired) ControlHelper.InvokeSafe(this, (MethodInvoker)(() => ProcessProgressUpdated(sender, e)));
            else _waitPointer.ProgressPercent = e.PercentComplete;
        }

        void ProcessStatusUpdated(object sender, StatusMessageEventArgs e)
        {
            if (InvokeRequired) ControlHelper.InvokeSafe(this, (MethodInvoker)(() => ProcessStatusUpdated(sender, e)));
            else
            {
                // Stores the text and repaints so that OnPaint lays out the new status line.
                _processStatus = e.Status.Text;
                Invalidate();
            }
        }

        void RunThreadProc()
        {
            try
            {
                _response = _process.Run(_requestObject);
            }
            catch (ThreadAbortException)
            {
                // Rethrowing lets an abort skip both the failed response and the Close call,
                // leaving CancelButtonClick to set the response and close the form.
                throw;
            }
            catch (Exception ex)
            {
                _response = WaitableProcessResponseFactory.GetFailedResponse<TResponse>(ex);
            }
            // Close is marshalled to the UI thread, which ends ShowDialog in Run.
            ControlHelper.InvokeSafe(this, (MethodInvoker)Close);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();

            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the cancel button, wired to CancelButtonClick, and a 70×70 wait pointer at
        /// (10,10) with progress hidden, on a 522×89 client area. The form is centred on its parent
        /// and kept out of the taskbar.
        /// </summary>
        private void InitializeComponent()
        {
            _cancelButton = new CommandLinkControl();
            _waitPointer = new WaitPointer();
            SuspendLayout();
            // 
            // _cancelButton
            // 
            _cancelButton.Anchor = AnchorStyles.None;
            _cancelButton.AutoSize = false;
            _cancelButton.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            _cancelButton.AutoWidthAdjust = false;
            _cancelButton.BackColor = Color.Transparent;
            _cancelButton.DisabledGlyph = null;
            _cancelButton.FocusRectColor = null;
            _cancelButton.FocusRectForced = false;
            _cancelButton.FocusRectInhibited = false;
            _cancelButton.Font = new Font("Segoe UI", 9F);
            _cancelButton.ForceDesaturatedGlyph = false;
            _cancelButton.Glyph = Properties.Resources.Cancel32;
            _cancelButton.GlyphOffset = new Point(0, 0);
            _cancelButton.HotGlyph = null;
            _cancelButton.Location = new Point(395, 18);
            _cancelButton.Margin = new Padding(9, 3, 14, 3);
            _cancelButton.Name = "_cancelButton";
            _cancelButton.Size = new Size(113, 52);
            _cancelButton.SubInstruction = null;
            _cancelButton.TabIndex = 5;
            _cancelButton.Text = Properties.Strings.Global_Cancel;
            _cancelButton.Click += CancelButtonClick;
            // 
            // _waitPointer
            // 
            _waitPointer.Active = true;
            _waitPointer.Anchor = AnchorStyles.None;
            _waitPointer.BackColor = Color.Transparent;
            _waitPointer.Location = new Point(10, 10);
            _waitPointer.Margin = new Padding(3, 0, 6, 0);
            _waitPointer.Name = "_waitPointer";
            _waitPointer.ProgressColor = Color.FromArgb(0, 130, 164);
            _waitPointer.ProgressPercent = 0;
            _waitPointer.ProgressSegmentShown = false;
            _waitPointer.ProgressShown = false;
            _waitPointer.SegmentBottomWidth = 3;
            _waitPointer.SegmentWidth = 6;
            _waitPointer.Size = new Size(70, 70);
            _waitPointer.TabIndex = 6;
            // 
            // WaitableProcessHandlerDialogue
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = Color.WhiteSmoke;
            ClientSize = new Size(522, 89);
            Controls.Add(_cancelButton);
            Controls.Add(_waitPointer);
            Name = "WaitableProcessHandlerDialogue";
            ShowInTaskbar = false;
            Padding = new Padding(6);
            StartPosition = FormStartPosition.CenterParent;
            ResumeLayout(false);
        }
    }
}
