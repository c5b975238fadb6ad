/*
 * Shows a splash window with a busy message on its own STA thread and dispatcher loop, so it keeps
 * repainting while the calling thread works. CreateAsync starts that thread, which builds and
 * shows the window, publishes it through the launcher's Window property, then runs the dispatcher.
 * The caller waits until Window is set and returns it. Closing the window shuts that dispatcher
 * down and lets the thread end. The window belongs to the new thread, so callers must go through
 * its Dispatcher to touch it.
 */
namespace GarbeNix.UI.Sql.Dialog
{
	using Properties;
	using System;
	using System.Threading;
	using System.Windows;
	using System.Windows.Media;
	using System.Windows.Threading;
	using Telerik.Windows.Controls;

	public partial class LoadingSplashDialog
	{
		public static readonly DependencyProperty BusyMessageProperty =
			DependencyProperty.Register(
				"BusyMessage",
				typeof(string),
				typeof(LoadingSplashDialog),
				new PropertyMetadata(null));

		public LoadingSplashDialog()
		{
			// A default theme is set only when none exists, so a theme the application chose is
			// kept.
			if (StyleManager.ApplicationTheme == null)
			{
				StyleManager.ApplicationTheme = new Windows8Theme();
			}

			this.InitializeComponent();
			// The resources are loaded by InitializeComponent, so this must follow it; a missing
			// key or non-Brush value leaves the border brush null.
			this.BorderBrush = this.Resources["AccentBrush"] as Brush;			
			this.BorderThickness = new Thickness(3.0d);
		}

		public string BusyMessage
		{
			get
			{
				return (string)this.GetValue(BusyMessageProperty);
			}

			set
			{
				this.SetValue(BusyMessageProperty, value);
			}
		}

		public static LoadingSplashDialog CreateAsync(string message)
		{
			var launcher = new AsyncWindowLauncher(message);
			var thread = new Thread(launcher.CreateWindow);
			// WPF windows require an STA thread.
			thread.SetApartmentState(ApartmentState.STA);
			thread.Start();
			// Spins without sleeping until the launcher thread assigns Window.
			do
			{
			}
			while (launcher.Window == null);
			return launcher.Window;
		}

		private void OnWindowClosed(object sender, EventArgs args)
		{
			// Ends Dispatcher.Run on the splash thread so the thread can exit.
			this.Dispatcher.InvokeShutdown();
		}

		private class AsyncWindowLauncher
		{
			private readonly string _message;

			public AsyncWindowLauncher(string message)
			{
				this._message = message;
			}

			public LoadingSplashDialog Window { get; private set; }

			public void CreateWindow()
			{
				// A null, empty or whitespace message falls back to the resource loading string.
				var window = new LoadingSplashDialog
				{
					BusyMessage = string.IsNullOrWhiteSpace(this._message) ? Strings.LoadingDotDotDot : this._message
				};

				window.Closed += window.OnWindowClosed;
				window.Show();
				// Set only after Show, so a non-null Window seen by CreateAsync is already
				// visible.
				this.Window = window;
				// Blocks this thread processing window messages until OnWindowClosed calls
				// InvokeShutdown.
				Dispatcher.Run();
			}
		}
	}
}
