using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Windows.Forms;

namespace GarbeNix.UI.Helper
{
	/// <summary>
	/// Provides a quick-rendering double buffered control.
	/// </summary>
	public abstract class OptimizedDoubleBufferControl : Control
	{
		private readonly BufferedGraphicsContext context;
		private BufferedGraphics grafx;

		/// <summary>
		/// Initializes a new instance of the <see cref="OptimizedDoubleBufferControl"/> class.
		/// </summary>
		protected OptimizedDoubleBufferControl()
		{
			// Double buffering must be off to allow typical memory buffering.
			SetStyle(ControlStyles.UserPaint | ControlStyles.Opaque | ControlStyles.AllPaintingInWmPaint, true);
			// The control keeps its own buffer, so the framework's built-in double buffer is
			// switched off to avoid buffering twice.
			SetStyle(ControlStyles.OptimizedDoubleBuffer, false);

			this.context = BufferedGraphicsManager.Current;

			// One pixel is added to each side. The shared context's maximum buffer only ever
			// grows, because other controls also use the same context.
			var size = new Size(Width + 1, Height + 1);
			if (this.context.MaximumBuffer.Width < size.Width || this.context.MaximumBuffer.Height < size.Height)
			{
				this.context.MaximumBuffer = new Size(Width + 1, Height + 1);
			}

			// This runs while the control still has its default size. The buffer is reallocated on
			// every resize.
			this.grafx = this.context.Allocate(CreateGraphics(), new Rectangle(0, 0, Width, Height));
		}

		/// <summary>
		/// Gets or sets a value indicating whether we should prevent automatic
		/// invalidation while in the invalidate method.
		/// </summary>
		/// <value>
		/// 	<c>true</c> if invalidation should be inhibited; otherwise, <c>false</c>.
		/// </value>
		public bool InhibitInvalidation { get; set; }

		/// <summary>
		/// We stub this out to perform/invoke custom drawing.
		/// </summary>
		/// <param name="graphics">The graphics.</param>
		protected abstract void DoPainting(Graphics graphics);

		/// <summary>
		/// Invalidates this the control.
		/// </summary>
		public new void Invalidate()
		{
			// While InhibitInvalidation is true, no repaint into the buffer happens at all, so
			// what is drawn can fall behind the control's state.
			if (!this.InhibitInvalidation)
			{
				this.InvalidateInternal();
			}
		}

		/// <summary>
		/// Invalidates this control.
		/// </summary>
		/// <param name="withImmediateRefresh">if set to <c>true</c> [with immediate refresh].</param>
		public void Invalidate(bool withImmediateRefresh)
		{
			if (!this.InhibitInvalidation)
			{
				this.InvalidateInternal();
				if (withImmediateRefresh)
				{
					this.Refresh();
				}
			}
		}

		/// <summary>
		/// Raises the <see cref="E:System.Windows.Forms.Control.Paint"/> event.
		/// </summary>
		/// <param name="pe">A <see cref="T:System.Windows.Forms.PaintEventArgs"/> that contains the event data.</param>
		[SuppressMessage(
			"Microsoft.Design",
			"CA1062:Validate arguments of public methods",
			MessageId = "0",
			Justification = "PaintEventArgs is never null according to R#")]
		protected sealed override void OnPaint(PaintEventArgs pe)
		{
			// Painting only copies the buffer to the screen. All drawing happens earlier, in
			// DoPainting, through InvalidateInternal.
			this.grafx.Render(pe.Graphics);
		}

		/// <summary>
		/// Raises the <see cref="E:System.Windows.Forms.Control.Resize"/> event.
		/// </summary>
		/// <param name="e">An <see cref="T:System.EventArgs"/> that contains the event data.</param>
		protected override void OnResize(EventArgs e)
		{
			// During base construction the context may not be set yet, and then the resize is
			// skipped entirely, including base.OnResize.
			if (this.context != null)
			{
				var size = new Size(Width + 1, Height + 1);
				if (this.context.MaximumBuffer.Width < size.Width || this.context.MaximumBuffer.Height < size.Height)
				{
					this.context.MaximumBuffer = size;
				}
				if (this.grafx != null)
				{
					// The old buffer is disposed before the new one is allocated, so only one
					// buffer per control is held at a time.
					this.grafx.Dispose();
					this.grafx = null;
				}
				using (Graphics g = CreateGraphics())
				{
					this.grafx = this.context.Allocate(g, new Rectangle(0, 0, Width + 1, Height + 1));
				}
				// The new buffer starts out blank, so it is redrawn and refreshed at once to avoid
				// showing an empty frame.
				this.Invalidate(true);
				base.OnResize(e);
			}
		}

		/// <summary>
		/// Invalidates this instance.
		/// </summary>
		private void InvalidateInternal()
		{
			// The content is drawn into the off-screen buffer before the invalidate, so the paint
			// that follows renders up-to-date content.
			this.DoPainting(this.grafx.Graphics);
			base.Invalidate();
		}
	}
}
