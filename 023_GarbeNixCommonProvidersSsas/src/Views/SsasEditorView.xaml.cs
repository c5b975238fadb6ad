using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Providers.Ssas.ViewModels;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.UI;
using GarbeNix.CarbonFramework.UI.Views;
using GarbeNix.UI.Sql.Helpers;
using Telerik.Windows.Controls;

namespace GarbeNix.Common.Providers.Ssas.Views
{
	/// <summary>
	/// Interaction logic for SsasEditorView.xaml
	/// </summary>
	public partial class SsasEditorView
	{
		private readonly SsasEditorViewModel _viewModel;

		/// <summary>
		/// Initializes a new instance of the <see cref="SsasEditorView" /> class.
		/// </summary>
		/// <param name="sourceProvider">Configuration options for the provider.</param>
		/// <exception cref="System.ArgumentNullException">sourceProvider</exception>
		public SsasEditorView(SsasSourceProviderBase sourceProvider )
		{
			if (sourceProvider == null)
			{
				throw new ArgumentNullException("sourceProvider");
			}
						
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

			InitializeComponent();
			// Wired before the view model is created so that the Edit Filter command, which raises
			// this action, already reaches this view.
			sourceProvider.EditFilter = EditFilter;
			DataContext = _viewModel = new SsasEditorViewModel(sourceProvider);
			
		}

		/// <summary>
		/// Performs all operations necessary to edit the source's filter.
		/// </summary>
		private void EditFilter()
		{
			// We have to marshal back to the gui thread to create the new window.
			Dispatch(EditValidatedFilter);
		}

		/// <summary>
		/// Dispatches the specified action.
		/// </summary>
		/// <param name="action">The action.</param>
		[SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
		private void Dispatch(Action action)
		{
			// BeginInvoke queues the action rather than running it inline, so the filter window is
			// created on the dispatcher thread even when the request arrives from elsewhere.
			Dispatcher.BeginInvoke(action);
		}

		/// <summary>
		/// Edits the filter provider with validation.
		/// </summary>
		private void EditValidatedFilter()
		{
			// Validation also writes the entered values into the options, so the filter editor
			// opens against the current server and credentials.
			var validationResult = _viewModel.ValidateForCommit();
			if (validationResult.IsValid)
			{
                var filterwindow = _viewModel.FilterProviderOption.CreateFilterEditor();
				var result = filterwindow.ShowDialog();
				// ShowDialog returns a nullable bool; only an explicit true keeps the edited
				// filter, while cancel or close leaves the previous one.
				if (result.HasValue && result.Value)
				{
					_viewModel.FilterProviderOption.DirtyValue = filterwindow.ViewModel.FilterProvider;
				}
			}
			else
			{
				// Aggregate throws on an empty sequence, so this relies on an invalid result
				// always carrying at least one message.
				DialogProvider.ShowError("Connection information not set",
					validationResult.ValidationErrorMessages.Aggregate((x, y) => x + Environment.NewLine + y));
			}
		}


        /// <summary>
        /// Tries the commit.
        /// </summary>
        /// <param name="onComplete">The on complete.</param>
        public override void TryCommit(Action<bool> onComplete)
        {
            var validationResult = _viewModel.ValidateForCommit();
            if (validationResult.IsValid)
            {
                // Committing only reports success here; the values were already copied into the
                // options by ValidateForCommit.
                onComplete.Raise(true);
            }
            else
            {
                DialogProvider.ShowError("Connection information not set",
                    validationResult.ValidationErrorMessages.Aggregate((x, y) => x + Environment.NewLine + y));
                onComplete.Raise(false);
            }
        }

		/// <summary>
		/// Sets the editable parameters.
		/// </summary>
		/// <param name="editableParameters">The editable parameters.</param>
		public override void SetEditableParameters(IOptionGroup editableParameters)
		{
			_viewModel.SetEditableParameters(editableParameters);
			// The password box is filled by hand because PasswordBox.Password cannot be bound; a
			// null password leaves the box as it was.
			if (_viewModel.Password != null)
				AzurePasswordBox.Password = _viewModel.Password.ConvertToInsecureString();
		}

        private void PasswordBoxPasswordChanged(object sender, RoutedEventArgs e)
        {
            var passwordBox = sender as PasswordBox;
            if (passwordBox != null)
                PasswordHelper.SetEncryptedPassword((DependencyObject)sender, passwordBox.SecurePassword);
        }
	}
}
