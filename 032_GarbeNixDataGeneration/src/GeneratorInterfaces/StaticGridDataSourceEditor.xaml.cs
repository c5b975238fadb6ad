namespace GarbeNix.DataGeneration.GeneratorInterfaces
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Windows;

    using GarbeNix.DataGeneration.Contracts;
    using GarbeNix.DataGeneration.Models.DataGenerationDataSources;

    /// <summary>
    /// Edits the columns and the rows of a <see cref="StaticGridDataSource"/>, one page at a time.
    /// </summary>
    public partial class StaticGridDataSourceEditor : GeneratorEditor
    {
        private readonly StaticGridDataSourceEditorViewModel _viewModel;

        public StaticGridDataSourceEditor(IDataGenerationSolution solution, StaticGridDataSource dataSource,
                                          IList<IDataGeneratorOutput> implicitOutputs)
        {
            _viewModel = new StaticGridDataSourceEditorViewModel(solution, dataSource, implicitOutputs);
            InitializeComponent();
            DataContext = _viewModel;
            _viewModel.PropertyChanged += OnViewModelPropertyChanged;
            Unloaded += (sender, e) => _viewModel.Dispose();
            ShowPage();
        }

        public override void TryCommit(Action<bool> onComplete)
        {
            _viewModel.TryCommit(onComplete);
        }

        public override bool Cancel()
        {
            return _viewModel.Cancel();
        }

        private void OnViewModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "Page")
            {
                ShowPage();
            }
        }

        private void ShowPage()
        {
            ConfigureColumnsPanel.Visibility = _viewModel.Page == StaticGridDataSourceEditorPage.ConfigureColumns ? Visibility.Visible : Visibility.Collapsed;
            AddColumnPanel.Visibility = _viewModel.Page == StaticGridDataSourceEditorPage.AddColumn ? Visibility.Visible : Visibility.Collapsed;
            EditDataPanel.Visibility = _viewModel.Page == StaticGridDataSourceEditorPage.EditData ? Visibility.Visible : Visibility.Collapsed;
        }
    }
}
