namespace GarbeNix.DataGeneration.GeneratorInterfaces
{
	using System;

	using GarbeNix.DataGeneration.Contracts;
	using GarbeNix.DataGeneration.Models.DataGenerationDataSources;

	/// <summary>
	/// Edits the seed, increment and limit of a <see cref="SequentialNumberDataSource"/>.
	/// </summary>
	public partial class SequentialNumberEditor : GeneratorEditor
	{
		private readonly SequentialNumberEditorViewModel _viewModel;

		public SequentialNumberEditor(IDataGenerationSolution solution, SequentialNumberDataSource dataSource)
		{
			_viewModel = new SequentialNumberEditorViewModel(solution, dataSource);
			InitializeComponent();
			DataContext = _viewModel;
		}

		public override void TryCommit(Action<bool> onComplete)
		{
			_viewModel.TryCommit(onComplete);
		}
	}
}
