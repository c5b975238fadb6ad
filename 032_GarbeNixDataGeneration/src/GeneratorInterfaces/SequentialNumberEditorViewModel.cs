/*
 * Edits a sequential-number data source and validates it on commit. The constructor makes the name
 * unique within the solution, and TryCommit checks that the seed can move toward the limit in the
 * increment's direction and that no other data source shares the name. onComplete receives true
 * only when neither check sets a message.
 */
namespace GarbeNix.DataGeneration.GeneratorInterfaces
{
	using System;
	using System.Linq;

	using GalaSoft.MvvmLight;

	using GarbeNix.DataGeneration.Contracts;
	using GarbeNix.DataGeneration.Models.DataGenerationDataSources;
	using GarbeNix.UI.Sql.ViewModels;

	using Properties;


	internal class SequentialNumberEditorViewModel : AlsavioViewModelBase
	{
		private readonly IDataGenerationSolution _solution;
		private string _validationMessage;

		public SequentialNumberEditorViewModel(IDataGenerationSolution solution, SequentialNumberDataSource dataSource)
		{
			if (solution == null)
			{
				throw new ArgumentNullException(nameof(solution));
			}

			if (dataSource == null)
			{
				throw new ArgumentNullException(nameof(dataSource));
			}
			
			this._solution = solution;
			this.DataSource = dataSource;

			// While editing, this editor is bound to the metadata editor's context. 
			// To prevent the user from changing the name to the same name as another
			// data source in the solution, set up a unique name. The new name will overwrite
			// whatever the user supplies.
			dataSource.EnsureUniqueName(solution);
		}

		public SequentialNumberDataSource DataSource { get; private set; }

		public string ValidationMessage
		{
			get
			{
				return _validationMessage;
			}

			set
			{
				if (value == _validationMessage)
				{
					return;
				}

				_validationMessage = value;
				this.RaisePropertyChanged(() => this.ValidationMessage);
			}
		}

		public void TryCommit(Action<bool> onComplete)
		{
			// Reset to empty so that a blank message at the end means every check passed.
			this.ValidationMessage = string.Empty;

			// A zero increment is treated like a positive one: seed 10 with limit 5 fails for
			// increment 1 or 0 but passes for -1, and a seed equal to the limit passes in both
			// directions.
			if (this.DataSource.Increment >= 0 &&
				this.DataSource.Seed > this.DataSource.Limit)
			{
				this.ValidationMessage =
					Strings
						.AddDataSourceProviderWizardViewModel_OnDone_The_Sequential_Number_Data_Provider_must_have_a_seed_that_is_less_than_the_limit_if_the_increment_is_positive_;
			}
			else if (
				this.DataSource.Increment < 0 &&
				this.DataSource.Seed < this.DataSource.Limit)
			{
				this.ValidationMessage =
					Strings
						.AddDataSourceProviderWizardViewModel_OnDone_The_Sequential_Number_Data_Provider_must_have_a_seed_that_is_greater_than_the_limit_if_the_increment_is_negative_;
			}

			// Runs after the seed check and overwrites its message, so when both checks fail only
			// the unique-name message is shown.
			if (
				this._solution.DataSources.Where(x => x != this.DataSource)
					.Any(
						x =>
							string.Equals(
								x.Name,
								this.DataSource.Name,
								StringComparison.OrdinalIgnoreCase)))
			{
				this.ValidationMessage =
					Strings
						.AdoNetDataGenerationEditorViewModel_ValidateAdoNetOptions_Please_provide_a_unique_name_;
			}
			
			onComplete(string.IsNullOrWhiteSpace(this.ValidationMessage));
		}
	}
}
