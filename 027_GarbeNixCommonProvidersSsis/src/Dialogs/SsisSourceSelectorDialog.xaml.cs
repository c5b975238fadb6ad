/*
 * Hosts an SsisSourceSelector view in a modal window and exposes the location picked in it. The
 * constructor configures the selector with the given provider and validation callback, and maps
 * its OK and cancel actions onto DialogResult, which closes a modally shown window.
 * ShowDialog(IntPtr) lets a native window own the dialog.
 */
using System;
using System.Windows;
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.Common.Providers.Ssis.Views;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Providers.Ssis.Dialogs
{
	public partial class SsisSourceSelectorDialog : Window
	{
		private readonly SsisSourceSelector _sourceSelector;

		public SsisSourceSelectorDialog(
			ISsisSourceProvider sourceProvider,
			FileSystemObject initialLocation,
			Action<FileSystemObject, ISsisSourceProvider> setValidationConstraints)
		{
			InitializeComponent();

			_sourceSelector = new SsisSourceSelector();
			_sourceSelector.SetDataContext(sourceProvider, false, true, setValidationConstraints, new PackageHelper());
			_sourceSelector.OnOk = () => DialogResult = true;
			_sourceSelector.OnCancel = () => DialogResult = false;
			if (initialLocation != null)
				_sourceSelector.SelectedLocation = initialLocation;

			DialogContent.Content = _sourceSelector;
		}

		public bool? ShowDialog(IntPtr owner)
		{
			var helper = new System.Windows.Interop.WindowInteropHelper(this);
			// The window handle has to exist before a native owner handle can be assigned to it.
			helper.EnsureHandle();
			if (owner != IntPtr.Zero)
				helper.Owner = owner;

			return ShowDialog();
		}

		public FileSystemObject SelectedLocation => _sourceSelector.SelectedLocation;
	}
}
