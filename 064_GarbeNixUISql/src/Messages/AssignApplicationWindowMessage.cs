namespace GarbeNix.UI.Sql.Messages
{
	using System.Windows;

	/// <summary>
	/// A message sent to assign the current application window in order to allow a showing modal dialog from within a ViewModel.
	/// </summary>
	public sealed class AssignApplicationWindowMessage
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="AssignApplicationWindowMessage" /> class.
		/// </summary>
		/// <param name="childWindow">The child window, cannot be null.</param>
		public AssignApplicationWindowMessage(Window childWindow)
		{
			this.ChildWindow = childWindow;
		}

		/// <summary>
		/// Gets the child window.
		/// </summary>
		public Window ChildWindow { get; private set; }

		/// <summary>
		/// Gets or sets a value indicating whether this instance is handled.
		/// </summary>
		public bool IsHandled { get; set; }
	}
}
