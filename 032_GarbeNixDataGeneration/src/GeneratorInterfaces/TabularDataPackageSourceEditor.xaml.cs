namespace GarbeNix.DataGeneration.GeneratorInterfaces
{
	using System;
	using System.ComponentModel;
	using System.Windows;

	using GarbeNix.DataGeneration.Contracts;
	using GarbeNix.DataGeneration.Models.DataGenerationDataSources;

	/// <summary>
	/// Picks the tabular data package and the resource of a <see cref="TabularDataPackageDataSource"/>.
	/// </summary>
	public partial class TabularDataPackageSourceEditor : GeneratorEditor
	{
		private readonly TabularDataPackageSourceEditorViewModel _viewModel;

		public TabularDataPackageSourceEditor(IDataGenerationSolution solution, TabularDataPackageDataSource dataSource)
		{
			_viewModel = new TabularDataPackageSourceEditorViewModel(solution, dataSource);
			InitializeComponent();
			DataContext = _viewModel;
			_viewModel.PropertyChanged += OnViewModelPropertyChanged;
			Loaded += (sender, e) => _viewModel.OnLoaded();
		}

		public override void TryCommit(Action<bool> onComplete)
		{
			_viewModel.TryCommit(onComplete);
		}

		private void OnViewModelPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == "IsBusy")
			{
				BusyText.Visibility = _viewModel.IsBusy ? Visibility.Visible : Visibility.Collapsed;
			}
		}
	}
}
