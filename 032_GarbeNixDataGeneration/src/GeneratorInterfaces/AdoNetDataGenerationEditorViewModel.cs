/*
 * Edits an ADO.NET data source and proves its query before the wizard may commit. OnLoaded loads
 * the machine's provider factories on a background task, then, on the captured context, selects
 * the data source's provider or falls back to System.Data.SqlClient. Committing takes two passes:
 * the first TryCommit validates the options and starts the query, whose continuation builds
 * DataSource.Outputs from the result columns and stores TestDataTable; a later TryCommit succeeds
 * because that table is set. IsAdoNetBusy and AdoNetBusyContent drive the busy display for both
 * background operations.
 */
namespace GarbeNix.DataGeneration.GeneratorInterfaces
{
	using System;
	using System.Collections.Generic;
	using System.Data;
	using System.Diagnostics.CodeAnalysis;
	using System.Globalization;
	using System.Linq;
	using System.Threading.Tasks;

	using GalaSoft.MvvmLight;
	using GalaSoft.MvvmLight.Command;
	using GalaSoft.MvvmLight.Messaging;

	using GarbeNix.Common.Messages;
	using GarbeNix.Common.Sql;
	using GarbeNix.Common.Sql.Models;
	using GarbeNix.DataGeneration.Contracts;
	using GarbeNix.DataGeneration.Models;
	using GarbeNix.DataGeneration.Models.DataGenerationDataSources;
	using GarbeNix.UI.Sql.Messages;
	using GarbeNix.UI.Sql.ViewModels;

	using Properties;

	/// <summary>
	/// A ViewModel used by the "Add Data" or "Edit Data" wizard that is responsible for
	/// setting up ADO.NET Data Generation providers.
	/// </summary>
	internal class AdoNetDataGenerationEditorViewModel : AlsavioViewModelBase
	{
		/// <summary>
		/// Kept only for the name-uniqueness check in ValidateAdoNetOptions.
		/// </summary>
		private readonly IDataGenerationSolution _solution;
		private string _adoNetBusyContent;
		private IEnumerable<AdoNetProviderFactory> _availableAdoNetProviders;
		private bool _isAdoNetBusy;
		private AdoNetProviderFactory _selectedAdoNetProvider;
		private DataTable _testDataTable;
		private string _validationMessage;

		public AdoNetDataGenerationEditorViewModel(IDataGenerationSolution solution, AdoNetDataGenerationDataSource dataSource)
		{
			if (solution == null)
			{
				throw new ArgumentNullException(nameof(solution));
			}

			if (dataSource == null)
			{
				throw new ArgumentNullException(nameof(dataSource));
			}

			_solution = solution;
			this.DataSource = dataSource;

			// While editing, this editor is bound to the metadata editor's context.
			// To prevent the user from changing the name to the same name as another
			// data source in the solution, set up a unique name. The new name will overwrite
			// whatever the user supplies.
			dataSource.EnsureUniqueName(solution);

			// Initialize the editor connection string.
			if (string.IsNullOrEmpty(dataSource.ConnectionString))
			{
				// A data source with no connection string starts from the solution's connection
				// string.
				dataSource.EditorConnectionString = solution.ConnectionString;
			}

			// This is due to the way telerik's generic editor grid works.  Telerik will not 
			// wire up this command for us, but the generic grid will.  The generic grid usess
			// a convention to apend "Command" and then look for it in the view model to find
			// the command.
			BrowseForConnectionCommand = new RelayCommand(this.OnBrowseForConnection);
			// Clearing TestDataTable matters because TryCommit succeeds at once whenever a table
			// is present, so after Back the next commit runs the query again.
			BackCommand = new RelayCommand(() => TestDataTable = null);
		}

		[SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "False positive.")]
		public string AdoNetBusyContent
		{
			get
			{
				return _adoNetBusyContent;
			}

			private set
			{
				if (value == _adoNetBusyContent)
				{
					return;
				}

				_adoNetBusyContent = value;
				this.RaisePropertyChanged(() => this.AdoNetBusyContent);
			}
		}

		public IEnumerable<AdoNetProviderFactory> AvailableAdoNetProviders
		{
			get
			{
				return _availableAdoNetProviders;
			}

			private set
			{
				if (Equals(value, _availableAdoNetProviders))
				{
					return;
				}

				_availableAdoNetProviders = value;
				this.RaisePropertyChanged(() => this.AvailableAdoNetProviders);
			}
		}

		[SuppressMessage(
			"Microsoft.Performance",
			"CA1811:AvoidUncalledPrivateCode",
			Justification = "False positive.")]
		public RelayCommand BrowseForConnectionCommand { get; private set; }

		[SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "False positive.")]
		public RelayCommand BackCommand { get; private set; }

		public AdoNetDataGenerationDataSource DataSource { get; private set; }

		[SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "False positive.")]
		public bool IsAdoNetBusy
		{
			get
			{
				return _isAdoNetBusy;
			}

			private set
			{
				if (value.Equals(_isAdoNetBusy))
				{
					return;
				}

				_isAdoNetBusy = value;
				this.RaisePropertyChanged(() => this.IsAdoNetBusy);
			}
		}

		public AdoNetProviderFactory SelectedAdoNetProvider
		{
			get
			{
				return _selectedAdoNetProvider;
			}

			set
			{
				if (Equals(value, _selectedAdoNetProvider))
				{
					return;
				}

				_selectedAdoNetProvider = value;
				// A null selection also clears the data source's invariant name, which makes
				// ValidateAdoNetOptions return the select-a-provider message.
				this.DataSource.InvariantName = value?.InvariantName;
				this.RaisePropertyChanged(() => this.SelectedAdoNetProvider);
			}
		}

		public DataTable TestDataTable
		{
			get
			{
				return _testDataTable;
			}

			private set
			{
				if (Equals(value, _testDataTable))
				{
					return;
				}

				_testDataTable = value;
				this.RaisePropertyChanged(() => this.TestDataTable);
			}
		}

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

		/// <summary>
		/// Outputs, TestDataTable and the message are reset first, so a failed run leaves no
		/// outputs or table from an earlier one; a missing provider returns before the busy flag is
		/// raised.
		/// </summary>
		private void ExecuteUserQuery()
		{
			this.ValidationMessage = null;
			this.TestDataTable = null;
			this.DataSource.Outputs.Clear();

			if (this.SelectedAdoNetProvider == null)
			{
				this.ValidationMessage = Strings.PleaseSelectAnAdoNetProvider;
				return;
			}

			this.AdoNetBusyContent = string.Format(CultureInfo.CurrentCulture, Strings.ExecutingXXXQueryDotDotDot, this.DataSource.Name);
			this.IsAdoNetBusy = true;

			// The context is captured on the calling thread so that OnQueryExecuted, which sets
			// bound properties, runs back on that context rather than on the worker thread.
			var context = this.GetCurrentContext();
			Task<DataTable>
				.Factory
				.StartNew(
					() => AdoNetHelper.ExecuteQueryIntoDataTable(
						this.SelectedAdoNetProvider.InvariantName,
						this.DataSource.ConnectionString,
						this.DataSource.Query,
						false))
				.ContinueWith(this.OnQueryExecuted, context);
		}

		/// <summary>
		/// A faulted task reports the innermost exception message, and a null or column-less result
		/// reports that the query must return data; otherwise each result column is turned into a
		/// DataGenerationColumn and offered to the data source for a matching output.
		/// </summary>
		private void OnQueryExecuted(Task<DataTable> t)
		{
			try
			{
				if (t.IsFaulted)
				{
					this.ValidationMessage = t.Exception?.Flatten().GetBaseException().Message ?? Strings.An_unknown_error_occurred_while_attempting_to_load_the_ADO_NET_providers;
					return;
				}

				if (t.Result == null || t.Result.Columns.Count < 1)
				{
					this.TestDataTable = null;
					this.ValidationMessage = Strings.Please_provide_a_query_that_returns_data_and_contains_at_least_one_column;
					return;
				}

				// Ordinals are 1-based: for columns "Id", "" and "Name", Id gets 1, Name gets 3
				// and errorIndices holds {2}.
				var columnCounter = 0;
				var errorIndices = new HashSet<int>();
				// Ensure the data generators and the columns are configured.
				foreach (var col in t.Result.Columns.OfType<DataColumn>())
				{
					columnCounter++;
					if (string.IsNullOrWhiteSpace(col.ColumnName))
					{
						errorIndices.Add(columnCounter);
					}
					else
					{
						// Reference-typed columns count as nullable even when AllowDBNull is
						// false.
						var column = new DataGenerationColumn
						{
							Name = col.ColumnName,
							OrdinalPosition = columnCounter,
							CharacterMaxLength = col.MaxLength,
							InternalDataType = col.DataType,
							IsNullable = col.DataType.IsClass || col.AllowDBNull,
							DefaultValue = col.DefaultValue?.ToString()
						};

						// Add the best possible match for the column, if one was found.
						var output = this.DataSource.DetectBestAvailableOutputForColumn(column);

						// A column with no matching output adds nothing, so Outputs can end up
						// with fewer entries than the table has columns.
						if (output != null)
						{
							this.DataSource.Outputs.Add(output);
						}
					}
				}

				// The table is stored only when every column has a name; otherwise it stays null,
				// so TryCommit cannot pass, though outputs for the named columns remain in
				// Outputs.
				if (!errorIndices.Any())
				{
					this.TestDataTable = t.Result;
				}
				else
				{
					// Aggregate joins the indices with ", ", so {2, 5} becomes "2, 5"; it is
					// reached only when errorIndices is non-empty, since Aggregate on an empty
					// sequence throws.
					var columns = errorIndices
						.Select(x => x.ToString(CultureInfo.CurrentCulture))
						.Aggregate((x, y) => string.Format(CultureInfo.CurrentCulture, "{0}, {1}", x, y));

					this.ValidationMessage = string.Format(
						CultureInfo.CurrentCulture,
						Strings.AdoNetDataGenerationEditorViewModel_ExecuteUserQuery_MissingColumnNames,
						columns.Trim().Trim(new[] { ',' }).Trim());
				}
			}
			finally
			{
				// Runs on every path, including the early returns, so the busy display is always
				// dismissed.
				this.AdoNetBusyContent =  Strings.LoadingDotDotDot;
				this.IsAdoNetBusy = false;
			}
		}

		/// <summary>
		/// The current connection string goes into the request only when it is non-blank; the
		/// callback writes whatever the handler returns into EditorConnectionString, and the
		/// InstanceId token limits delivery to recipients registered with that token.
		/// </summary>
		private void OnBrowseForConnection()
		{
			Action<string> onSuccess = connectionString => { this.DataSource.EditorConnectionString = connectionString; };

			var msg = string.IsNullOrWhiteSpace(this.DataSource.ConnectionString)
				? new AdoNetConnectionStringRequestedMessage(
					this,
					this.DataSource.InvariantName,
					onSuccess)
				: new AdoNetConnectionStringRequestedMessage(
					this,
					this.DataSource.InvariantName,
					this.DataSource.ConnectionString,
					onSuccess);
			Messenger.Default.Send(msg, this.InstanceId);
		}

		public void OnLoaded()
		{
			this.AdoNetBusyContent = Strings.LoadingProvidersDotDotDot;
			this.IsAdoNetBusy = true;

			var context = this.GetCurrentContext();
			Task<IEnumerable<AdoNetProviderFactory>>
				.Factory
				.StartNew(AdoNetHelper.LoadLocalMachineProviderFactories)
				.ContinueWith(t =>
				{
					try
					{
						if (t.IsFaulted)
						{
							var errorMessage = t.Exception?.Flatten().GetBaseException().Message ??
										Strings.An_unknown_error_occurred_while_attempting_to_load_the_ADO_NET_providers;
							Messenger.Default.Send(
								new NonfatalErrorMessage(Strings.ProblemLoadingProviders, errorMessage, string.Empty),
								this.InstanceId);
							// On failure the provider list and selection stay as they were, and
							// the error is sent as a nonfatal message instead of going into
							// ValidationMessage.
							return;
						}

						// A null result becomes an empty list, so the FirstOrDefault below still
						// works.
						this.AvailableAdoNetProviders = t.Result == null
							? new List<AdoNetProviderFactory>()
							: new List<AdoNetProviderFactory>(t.Result);

						var selectableName = !string.IsNullOrWhiteSpace(this.DataSource?.InvariantName)
							? this.DataSource.InvariantName
							: "System.Data.SqlClient";

						// Try and select the requested provider.
						this.SelectedAdoNetProvider = this.AvailableAdoNetProviders.FirstOrDefault(
							x => string.Equals(x.InvariantName, selectableName, StringComparison.OrdinalIgnoreCase));
					}
					finally
					{
						this.IsAdoNetBusy = false;
						this.AdoNetBusyContent = Strings.LoadingDotDotDot;
					}
				}, context);
		}

		/// <summary>
		/// Reports true only when a query result already exists; otherwise it validates, starts the
		/// query when valid, and reports false on this call, so the user must commit again after
		/// the query finishes.
		/// </summary>
		public void TryCommit(Action<bool> onComplete)
		{
			if (this.TestDataTable != null)
			{
				onComplete(true);
				return;
			}

			this.ValidationMessage = this.ValidateAdoNetOptions();
			if (string.IsNullOrWhiteSpace(this.ValidationMessage))
			{
				this.ExecuteUserQuery();
			}

			onComplete(false);
		}

		/// <summary>
		/// Checks run in a fixed order and return the first failing message, or null when all pass.
		/// </summary>
		private string ValidateAdoNetOptions()
		{
			if (string.IsNullOrWhiteSpace(this.DataSource.InvariantName))
			{
				return Strings.PleaseSelectAnAdoNetProvider;
			}

			if (string.IsNullOrWhiteSpace(this.DataSource.Name))
			{
				return Strings.Please_provide_a_valid_name;
			}

			// The data source itself is excluded, and the comparison ignores case, so "Orders"
			// clashes with "orders".
			if (
				this._solution.DataSources.Where(x => x != this.DataSource)
					.Any(
						x =>
							string.Equals(
								x.Name,
								this.DataSource.Name,
								StringComparison.OrdinalIgnoreCase)))
			{
				return Strings.AdoNetDataGenerationEditorViewModel_ValidateAdoNetOptions_Please_provide_a_unique_name_;
			}

			if (string.IsNullOrWhiteSpace(this.DataSource.ConnectionString))
			{
				return Strings.Please_provide_a_valid_connection_string;
			}

			if (string.IsNullOrWhiteSpace(this.DataSource.Query))
			{
				return Strings.Please_provide_a_valid_query_that_returns_data;
			}

			return null;
		}
	}
}
