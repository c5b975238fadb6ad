namespace GarbeNix.UI.Sql.Dialog {
	using System;
	using System.Windows.Interop;

	using JetBrains.Annotations;

	using GarbeNix.Common.Sql.Interface;
	using GarbeNix.Common.Wrappers;
	using GarbeNix.UI.Sql.Views;

	/// <summary>
	/// Interaction logic for SsisSourceSelectorDialog.xaml
	/// </summary>
	public partial class SsisSourceSelectorDialog 
	{
		readonly SsisSourceSelector _sourceSelector;

		/// <summary>
		/// Initializes a new instance of the <see cref="SsisSourceSelectorDialog"/> class.
		/// </summary>
		/// <param name="sourceProvider">The source provider.</param>
		/// <param name="initialLocation">The initial location.</param>
		/// <param name="setValidationConstraints">The set validation constraints.</param>
		public SsisSourceSelectorDialog([NotNull]ISsisSourceProvider sourceProvider, [NotNull]FileSystemObject initialLocation, [NotNull]Action<FileSystemObject, ISsisSourceProvider> setValidationConstraints) {
			InitializeComponent();
			_sourceSelector = new SsisSourceSelector();
			_sourceSelector.SetDataContext(sourceProvider, false, true, setValidationConstraints);
			// The dialog closes through the selector's callbacks: OK sets DialogResult to true,
			// Cancel to false, and ShowDialog returns that value.
			_sourceSelector.OnOk = () => DialogResult = true;
			_sourceSelector.OnCancel = () => DialogResult = false;
			// The initial location is applied only when given.
			if (initialLocation != null)
				_sourceSelector.SelectedLocation = initialLocation;
			DialogContent.Content = _sourceSelector;
		}

		/// <summary>
		/// Shows the dialog.
		/// </summary>
		/// <param name="owner">The owner.</param>
		/// <returns></returns>
		public bool? ShowDialog(IntPtr owner) {
			// EnsureHandle creates the native window handle before the dialog is shown, because
			// Owner is a native handle and is set on the helper before ShowDialog.
			var helper = new WindowInteropHelper(this);
			helper.EnsureHandle();
			// A zero owner leaves the dialog unowned; only a non-zero handle is attached as the
			// native parent.
			if (owner != IntPtr.Zero)
				helper.Owner = owner;
			return ShowDialog();
		}

		/// <summary>
		/// Gets the selected location.
		/// </summary>
		/// <value>
		/// The selected location.
		/// </value>
		public FileSystemObject SelectedLocation { get { return _sourceSelector.SelectedLocation; } }
	}
}
