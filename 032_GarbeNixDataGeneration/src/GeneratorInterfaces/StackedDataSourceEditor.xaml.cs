namespace GarbeNix.DataGeneration.GeneratorInterfaces
{
    using System;
    using System.ComponentModel;
    using System.Windows;

    using GarbeNix.DataGeneration.Contracts;
    using GarbeNix.DataGeneration.Models.DataGenerationDataSources;

    /// <summary>
    /// Edits the stack of generators of a <see cref="StackedDataSource"/>: the list of stacked sources, the choice of a
    /// new source and the new source's own editor, one page at a time.
    /// </summary>
    public partial class StackedDataSourceEditor : GeneratorEditor
    {
        private readonly StackedDataSourceEditorViewModel _viewModel;

        public StackedDataSourceEditor(IDataGenerationSolution solution, StackedDataSource dataSource)
        {
            _viewModel = new StackedDataSourceEditorViewModel(solution, dataSource);
            InitializeComponent();
            DataContext = _viewModel;
            _viewModel.PropertyChanged += OnViewModelPropertyChanged;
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
            HomePanel.Visibility = _viewModel.Page == StackedDataSourceEditorPage.Home ? Visibility.Visible : Visibility.Collapsed;
            ChooseNewSourcePanel.Visibility = _viewModel.Page == StackedDataSourceEditorPage.ChooseNewSource ? Visibility.Visible : Visibility.Collapsed;
            ConfigureNewSourcePanel.Visibility = _viewModel.Page == StackedDataSourceEditorPage.ConfigureNewSource ? Visibility.Visible : Visibility.Collapsed;
        }
    }
}
