using System;
using System.Collections.Generic;
using System.Windows;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.CarbonFramework.UI.ViewModel;
using GarbeNix.DocumentGen;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.CarbonFramework.UI.Views
{
	/// <summary>
	/// Interaction logic for GenerateDocumentationDialog.xaml
	/// </summary>
	public partial class GenerateDocumentationDialog : Window
	{
		/// <summary>
		/// Creates a new instance.
		/// </summary>
		/// <param name="defaultDocumentTitle">Default title of the generated document.</param>
		/// <param name="defaultOutputFolder">Default folder to save the generated documentation.</param>
		/// <param name="helpCompilerFileName">The Compiled HTML Help (CHM) compiler executable file name.</param>
		public GenerateDocumentationDialog(string defaultDocumentTitle, string defaultOutputFolder, string helpCompilerFileName)
		{
			InitializeComponent();
			// The view model is built after InitializeComponent so the dialog provider and
			// dispatcher wrap a fully initialised window; the same instance serves as DataContext
			// and backs the result properties.
			DataContext = _viewModel = new GenerateDocumentationDialogViewModel(
				Guid.NewGuid(),
				new DispatcherWrapper(Dispatcher),
				ExtendedDialogProviderFactory.ForWpfObject(this),
				defaultDocumentTitle,
				defaultOutputFolder,
				helpCompilerFileName
			);
		}

		/// <summary>
		/// The document title that was entered in the dialog.
		/// </summary>
		public string DocumentTitle { get { return _viewModel.DocumentTitle; } }

		/// <summary>
		/// The documentation outputs that were selected in the dialog.
		/// </summary>
		public IEnumerable<DocumentationOutput> Outputs { get { return _viewModel.Outputs; } }

		/// <summary>
		/// Read-only after construction, so DocumentTitle and Outputs always reflect the view model
		/// bound to this window.
		/// </summary>
		private readonly GenerateDocumentationDialogViewModel _viewModel;
	}
}
