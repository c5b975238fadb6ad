using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using GarbeNix.UI.Windows;


namespace GarbeNix.UI.ServiceProcess
{
	/// <summary>
	/// Class SmoothBorderForm.
	/// </summary>
	public class SmoothBorderForm : ShadowedPathWindow
	{
		private const int CornerSize = 20;				// corner radius
		private const int CornerSizeInc = CornerSize + 1;		// increased corner radius (one more pixel, due to antialiasing)

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Timer showFormTimer;


		/// <summary>
		/// Initializes a new instance of the <see cref="SmoothBorderForm"/> class.
		/// </summary>
		public SmoothBorderForm()
		{
			InitializeComponent();

			// The form starts hidden. ShowFormTimerTick reveals it after the timer's first tick.
			SetInvisible(true);

			UseOversizeLogo = true;
			DoubleBuffered = true;
		}

		/// <summary>
		/// Gets or sets a value indicating whether [double buffered].
		/// </summary>
		/// <value><c>true</c> if [double buffered]; otherwise, <c>false</c>.</value>
		protected sealed override bool DoubleBuffered {
			get { return base.DoubleBuffered; }
			set { base.DoubleBuffered = value; }
		}

		/// <summary>
		/// Gets a value indicating whether [show without activation].
		/// </summary>
		/// <value><c>true</c> if [show without activation]; otherwise, <c>false</c>.</value>
		protected override bool ShowWithoutActivation
		{
			// The form appears without taking focus from the active window.
			get { return true; }
		}

		/// <summary>
		/// Gets the usable bounds.
		/// </summary>
		/// <value>The usable bounds.</value>
		protected override Rectangle UsableBounds
		{
			// The whole client area is usable because there is no standard border.
			get { return ClientRectangle; }
		}

		/// <summary>
		/// Raises the <see cref="E:System.Windows.Forms.Control.Resize"/> event.
		/// </summary>
		/// <param name="e">A <see cref="T:System.EventArgs"></see> that contains the event data.</param>
		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);

			// Create rounded corners by filling a Path with corner arcs, all
			// joining flat borders, wich in turns come from DisplayRectangle.
			GraphicsPath path = null;
			try
			{
				path = new GraphicsPath();
				Rectangle bounds = new Rectangle(DisplayRectangle.Location,
					new Size(DisplayRectangle.Width - CornerSize, DisplayRectangle.Height - CornerSize));

				Rectangle topLeft = new Rectangle(bounds.Left, bounds.Top, CornerSize, CornerSize);
				Rectangle topRight = new Rectangle(bounds.Right, bounds.Top, CornerSize, CornerSize);
				Rectangle bottomLeft = new Rectangle(bounds.Left, bounds.Bottom, CornerSize, CornerSize);
				Rectangle bottomRight = new Rectangle(bounds.Right, bounds.Bottom, CornerSize, CornerSize);

				// The arcs run clockwise from the top-left corner, each a 90-degree quarter joined
				// by straight edges. With the default 284x262 client area, bounds is 264x242, so the
				// corner boxes span 0..20 and 264..284 horizontally.
				path.AddArc(topLeft, 180.0f, 90.0f);
				path.AddArc(topRight, 270.0f, 90.0f);
				path.AddArc(bottomRight, 360.0f, 90.0f);
				path.AddArc(bottomLeft, 90.0f, 90.0f);
				path.CloseFigure();

				// On success, ownership of the path passes to Path. It is disposed here only when
				// building it throws.
				Path = path;
			}
			catch (Exception)
			{
				if (path != null)
				{
					path.Dispose();
				}
				throw;
			}

			GraphicsPath outlinePath = null;
			try
			{
				outlinePath = new GraphicsPath();
				// The outline is one pixel smaller than the fill (outlineBounds is 263 wide for a 284-wide
				// client), so its antialiased stroke stays inside the filled region.
				var outlineBounds = new Rectangle(DisplayRectangle.Location, new Size(DisplayRectangle.Width - CornerSizeInc, DisplayRectangle.Height - CornerSizeInc));

				var outlineTopLeft = new Rectangle(outlineBounds.Left, outlineBounds.Top, CornerSize, CornerSize);
				var outlineTopRight = new Rectangle(outlineBounds.Right, outlineBounds.Top, CornerSize, CornerSize);
				var outlineBottomLeft = new Rectangle(outlineBounds.Left, outlineBounds.Bottom, CornerSize, CornerSize);
				var outlineBottomRight = new Rectangle(outlineBounds.Right, outlineBounds.Bottom, CornerSize, CornerSize);

				outlinePath.AddArc(outlineTopLeft, 180.0f, 90.0f);
				outlinePath.AddArc(outlineTopRight, 270.0f, 90.0f);
				outlinePath.AddArc(outlineBottomRight, 360.0f, 90.0f);
				outlinePath.AddArc(outlineBottomLeft, 90.0f, 90.0f);
				outlinePath.CloseFigure();
				// Ownership of outlinePath passes to OutlinePath, the same way as for Path.
				OutlinePath = outlinePath;
			}
			catch (Exception)
			{
				if (outlinePath != null)
				{
					outlinePath.Dispose();
				}
				throw;
			}

		}

		/// <summary>
		/// Windows message loop
		/// </summary>
		/// <param name="m">The m.</param>
		protected override void WndProc(ref Message m)
		{
			// Message 0x14 is WM_ERASEBKGND; swallowing it skips background erasing so the
			// double-buffered paint redraws without flicker. Every other message goes to the base
			// handler.
			if (m.Msg != 0x00000014)
			{
				base.WndProc(ref m);
			}
		}

		/// <summary>
		/// Shows the form timer tick.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
		private void ShowFormTimerTick(object sender, EventArgs e)
		{
			// The timer can still fire after the form is disposed, so this guard keeps it from
			// touching a dead window.
			if (!IsDisposed)
			{
				// This runs on the first 250 ms tick after construction. The timer is then
				// stopped, so the form becomes visible only once.
				SetInvisible(false);
				showFormTimer.Enabled = false;
			}
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region WindowsDesigner

		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Mobility",
			"CA1601:DoNotUseTimersThatPreventPowerStateChanges",
			Justification = "Timer only used during activation")]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.showFormTimer = new System.Windows.Forms.Timer(this.components);
			this.SuspendLayout();
			// 
			// showFormTimer
			// 
			this.showFormTimer.Enabled = true;
			this.showFormTimer.Interval = 250;
			this.showFormTimer.Tick += new System.EventHandler(this.ShowFormTimerTick);
			// 
			// SmoothBorderForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(284, 262);
			this.Name = "SmoothBorderForm";
			this.Visible = false;
			this.ResumeLayout(false);
		}
		#endregion

	}
}
