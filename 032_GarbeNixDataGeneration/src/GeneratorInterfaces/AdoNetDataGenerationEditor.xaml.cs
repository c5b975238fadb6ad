namespace GarbeNix.DataGeneration.GeneratorInterfaces
{
	using System;
	using System.ComponentModel;
	using System.Windows;

	using GalaSoft.MvvmLight.Messaging;

	using GarbeNix.Common.Messages;
	using GarbeNix.DataGeneration.Contracts;
	using GarbeNix.DataGeneration.Models.DataGenerationDataSources;
	using GarbeNix.UI.Sql.Helpers;
	using GarbeNix.UI.Sql.Messages;

	/// <summary>
	/// Edits the provider, connection string and query of an <see cref="AdoNetDataGenerationDataSource"/> and shows
	/// the query's preview before the data source is committed.
	/// </summary>
	public partial class AdoNetDataGenerationEditor : GeneratorEditor
	{
		private readonly AdoNetDataGenerationEditorViewModel _viewModel;

		public AdoNetDataGenerationEditor(IDataGenerationSolution solution, AdoNetDataGenerationDataSource dataSource)
		{
			_viewModel = new AdoNetDataGenerationEditorViewModel(solution, dataSource);
			InitializeComponent();
			DataContext = _viewModel;
			_viewModel.PropertyChanged += OnViewModelPropertyChanged;

			// The view model sends its requests under its InstanceId, so only this editor answers them.
			Messenger.Default.Register<AdoNetConnectionStringRequestedMessage>(this, _viewModel.InstanceId, OnConnectionStringRequested);
			Messenger.Default.Register<NonfatalErrorMessage>(this, _viewModel.InstanceId, OnNonfatalError);
			Loaded += (sender, e) => _viewModel.OnLoaded();
			Unloaded += (sender, e) => Messenger.Default.Unregister(this);
		}

		public override void TryCommit(Action<bool> onComplete)
		{
			_viewModel.TryCommit(onComplete);
		}

		private static void OnConnectionStringRequested(AdoNetConnectionStringRequestedMessage message)
		{
			var connectionString = AdoNetProviderConnectionStringUiHelper.ShowProviderConnectionStringBuilderUserInterface(
				message.InvariantName,
				message.ExistingConnectionString,
				true);
			if (!string.IsNullOrWhiteSpace(connectionString) && message.Callback != null)
			{
				message.Callback(connectionString);
			}
		}

		private static void OnNonfatalError(NonfatalErrorMessage message)
		{
			MessageBox.Show(string.Concat(message.Caption ?? string.Empty, Environment.NewLine, message.Content ?? string.Empty).Trim(),
				message.Title, MessageBoxButton.OK, MessageBoxImage.Warning);
		}

		private void OnViewModelPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == "IsAdoNetBusy")
			{
				BusyText.Visibility = _viewModel.IsAdoNetBusy ? Visibility.Visible : Visibility.Collapsed;
			}
			else if (e.PropertyName == "TestDataTable")
			{
				PreviewPanel.Visibility = _viewModel.TestDataTable != null ? Visibility.Visible : Visibility.Collapsed;
				QueryPanel.Visibility = _viewModel.TestDataTable == null ? Visibility.Visible : Visibility.Collapsed;
			}
		}
	}
}
