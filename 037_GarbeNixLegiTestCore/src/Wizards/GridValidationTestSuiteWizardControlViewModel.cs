/*
 * View model for a wizard that builds a grid validation manifest from a database query. The user
 * either configures a new connection through a dialog or picks one of the connection assets found
 * on the target suite, group or test. The constructor registers two forward checks. The
 * query-details check resolves the connection and query and loads the result columns on a
 * background task. When loading succeeds, those columns go into the shared `_assetEditor` and the
 * wizard is allowed to advance. The configuration check then inspects the manifest that editor has
 * filled in `Asset`, so the query step must have run first.
 */
using System;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.DataComparison.Helper;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Core.Wizards
{
	public class GridValidationTestSuiteWizardControlViewModel : WizardEditorViewModel<GridValidationTestSuiteWizardStep>
	{
		#region Fields and Constructors

		private const string IsNewConnectionPropertyName = "IsNewConnection";
		private bool _isNewConnection;

		private const string IsExistingConnectionPropertyName = "IsExistingConnection";
		private bool _isExistingConnection;

		private const string SelectedConnectionPropertyName = "SelectedConnection";
		private ConnectionAsset _selectedConnection;

		private const string ProviderNamePropertyName = "ProviderName";
		private string _providerName;

		private const string ConnectionStringPropertyName = "ConnectionString";
		private string _connectionString;

		private const string DiskBasedPropertyName = "DiskBased";
		private bool _diskBased;

		private const string QueryPropertyName = "Query";
		private string _query;

		private const string AssetEditorPropertyName = "AssetEditor";
		private ValidationManifestAssetEditor _assetEditor;

		public GridValidationTestSuiteWizardControlViewModel(IDispatcher dispatcher, IExtendedDialogProvider dialogProvider,
			ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest)
			: base(dispatcher, dialogProvider, targetSuite, targetGroup, targetTest)
		{
			// Connections are gathered in order suite, group, test, and duplicates are not
			// filtered, so the same asset can appear more than once.
			ExistingConnections = new ObservableCollection<ConnectionAsset>();
			if(null != targetSuite)
			{
				targetSuite.Assets.OfType<ConnectionAsset>().Each(ExistingConnections.Add);
			}
			if(null != targetGroup)
			{
				targetGroup.Assets.OfType<ConnectionAsset>().Each(ExistingConnections.Add);
			}
			if(null != targetTest)
			{
				targetTest.Assets.OfType<ConnectionAsset>().Each(ExistingConnections.Add);
			}
			// Computed once here, so it does not change if `ExistingConnections` is edited later.
			ExistingConnectionsAvailable = ExistingConnections.Any();
			// The new-connection mode is the default, and `_isExistingConnection` stays false
			// until the view sets it. Only `IsNewConnection` is read by the logic below, so the
			// two flags are not kept in sync by this class.
			_isNewConnection = true;
			_selectedConnection = ExistingConnections.FirstOrDefault();
			ConfigureConnectionCommand = new RelayCommand(ConfigureConnection);
			Asset = new ValidationManifestAsset();
			// A blank suite stands in when no target suite is given, so the editor always has one
			// to work with.
			_assetEditor = new ValidationManifestAssetEditor(targetSuite ?? new GarbeNix.LegiTest.Core.Schema.TestSuite());
			// The editor writes into the same `Asset` instance that `ValidateConfiguration` later
			// inspects.
			_assetEditor.SetEditableAsset(Asset);
			_assetEditor.DisableGridPicking();
			// Forward validators get an `onComplete` callback and call it only when the step may
			// be left. A validator that returns without calling it keeps the wizard on the current
			// page.
			RegisterForwardValidator(GridValidationTestSuiteWizardStep.QueryDetails, ValidateQueryDetailsPage);
			RegisterForwardValidator(GridValidationTestSuiteWizardStep.Configuration, ValidateConfiguration);
		}

		#endregion

		#region Properties

		public ObservableCollection<ConnectionAsset> ExistingConnections { get; }

		public bool ExistingConnectionsAvailable { get; private set; }

		public bool IsNewConnection
		{
			get { return _isNewConnection; }
			set
			{
				if(_isNewConnection == value)
				{
					return;
				}
				_isNewConnection = value;
				RaisePropertyChanged(IsNewConnectionPropertyName);
			}
		}

		public bool IsExistingConnection
		{
			get { return _isExistingConnection; }
			set
			{
				if(_isExistingConnection == value)
				{
					return;
				}
				_isExistingConnection = value;
				RaisePropertyChanged(IsExistingConnectionPropertyName);
			}
		}

		public ConnectionAsset SelectedConnection
		{
			get { return _selectedConnection; }
			set
			{
				if(ReferenceEquals(_selectedConnection, value))
				{
					return;
				}
				_selectedConnection = value;
				RaisePropertyChanged(SelectedConnectionPropertyName);
			}
		}

		public string ProviderName
		{
			get { return _providerName; }
			set
			{
				if(_providerName == value)
				{
					return;
				}
				_providerName = value;
				RaisePropertyChanged(ProviderNamePropertyName);
			}
		}

		public string ConnectionString
		{
			get { return _connectionString; }
			set
			{
				if(_connectionString == value)
				{
					return;
				}
				_connectionString = value;
				RaisePropertyChanged(ConnectionStringPropertyName);
			}
		}

		public bool DiskBased
		{
			get { return _diskBased; }
			set
			{
				if(_diskBased == value)
				{
					return;
				}
				_diskBased = value;
				RaisePropertyChanged(DiskBasedPropertyName);
			}
		}

		public string Query
		{
			get { return _query; }
			set
			{
				if(_query == value)
				{
					return;
				}
				_query = value;
				RaisePropertyChanged(QueryPropertyName);
			}
		}

		public RelayCommand ConfigureConnectionCommand { get; private set; }

		public ValidationManifestAsset Asset { get; }

		public ValidationManifestAssetEditor AssetEditor
		{
			get { return _assetEditor; }
			set
			{
				if(ReferenceEquals(_assetEditor, value))
				{
					return;
				}
				_assetEditor = value;
				RaisePropertyChanged(AssetEditorPropertyName);
			}
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// A dialog that throws is reported and then handled like a cancelled one. A null result
		/// leaves `ProviderName` and `ConnectionString` unchanged.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification="Connection exceptions not predictable")]
		private void ConfigureConnection()
		{
			IConnection createdConnection;
			try
			{
				createdConnection = Connection.ShowConnectionDialog(null);
			}
			catch(Exception e)
			{
				DialogProvider.ShowException(e, "showing the connection UI", false, GetType().Assembly);
				createdConnection = null;
			}
			if(null != createdConnection)
			{
				ProviderName = createdConnection.ProviderInvariantName;
				ConnectionString = createdConnection.ConnectionString;
			}
		}

		/// <summary>
		/// The step passes when at least one column or aggregate is validated, or when an empty set
		/// is required. For example, 0 columns plus 0 aggregates with `EmptySetRequired` false
		/// shows an error. The same counts with `EmptySetRequired` true pass.
		/// </summary>
		private void ValidateConfiguration(Action onComplete)
		{
			if(Asset.Manifest.ValidationColumns.Count + Asset.Manifest.AggregateValidationColumns.Count <= 0 && !Asset.Manifest.EmptySetRequired)
			{
				DialogProvider.ShowError(Strings.GridValidationTestSuiteWizardControlViewModel_ValidateConfiguration_No_validations_specified, Strings.GridValidationTestSuiteWizardControlViewModel_ValidateConfiguration_Please_specify_at_least_one_column_or_aggregate_to_validate);
				return;
			}
			onComplete.Raise();
		}

		#endregion

		#region Helper Methods

		/// <summary>
		/// For a new connection, parameter and environment-variable placeholders in the typed
		/// string are expanded. For an existing one, the value is resolved through the parameter
		/// provider by the asset's `UniqueId`, with a delegate giving the asset's own stored
		/// string. Without a selection the result is null.
		/// </summary>
		public string EffectiveConnectionString
		{
			get
			{
				var parms = TargetSuite.CreateParameterProvider(TargetTest);
				if (IsNewConnection)
				{
					return parms.ExpandParametersAndEnvironmentVariables(ConnectionString);
				}
				if (SelectedConnection == null)
				{
					return null;
				}
				return parms.GetTypedParameter(SelectedConnection.UniqueId, () => SelectedConnection.ConnectionString);
			}
		}

		/// <summary>
		/// Resolves the provider the same way `EffectiveConnectionString` resolves the connection
		/// string, so both come from one source.
		/// </summary>
		public string EffectiveProvider
		{
			get
			{
				var parms = TargetSuite.CreateParameterProvider(TargetTest);
				if (IsNewConnection)
				{
					return parms.ExpandParametersAndEnvironmentVariables(ProviderName);
				}
				if (SelectedConnection == null)
				{
					return null;
				}
				return parms.GetTypedParameter(SelectedConnection.UniqueId, () => SelectedConnection.ProviderInvariantName);
			}
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification="Is marshalled.")]
		private void LoadQueryColumns(Action onComplete, IParameterProvider parameterProvider)
		{
			// Set before the task starts and cleared in the continuation, whether loading
			// succeeded or failed.
			IsBusy = true;

			// Inputs are expanded on the calling thread before the task starts, so the background
			// work never touches view-model properties.
			var query = parameterProvider.ExpandParametersAndEnvironmentVariables(Query);
			var connectionString = parameterProvider.ExpandParametersAndEnvironmentVariables(ConnectionString);
			var provider = parameterProvider.ExpandParametersAndEnvironmentVariables(ProviderName);

			// The continuation is scheduled on the synchronization context captured here, so
			// `IsBusy`, the editor update and any dialogs run on the thread that started the load.
			System.Threading.Tasks.Task.Factory.StartNew(() => GridCollectionLoader.LoadColumns(provider, connectionString, query, 30))
				.ContinueWith(t =>
				{
					IsBusy = false;
					try
					{
						// `t.Result` rethrows a faulted task's error wrapped in an
						// `AggregateException`, and its inner exception is what gets shown.
						// `onComplete` runs only when the columns were set without error.
						_assetEditor.SetColumns(t.Result);
						onComplete.Raise();
					}
					catch(AggregateException e)
					{
						DialogProvider.ShowException(e.InnerException, Strings.SqlTestSuiteWizardControlViewModel_Commit_loading_columns, true, typeof(GridValidationTestSuiteWizardControl).Assembly);
					}
					catch(Exception e)
					{
						DialogProvider.ShowException(e, Strings.SqlTestSuiteWizardControlViewModel_Commit_loading_columns, true, typeof(GridValidationTestSuiteWizardControl).Assembly);
					}
				}, System.Threading.Tasks.TaskScheduler.FromCurrentSynchronizationContext());
		}

		/// <summary>
		/// The checks run in order: connection, then query. The first failure shows an error and
		/// stops, and the column load only starts once all of them pass.
		/// </summary>
		private void ValidateQueryDetailsPage(Action onComplete)
		{
			var parameterProvider = TargetSuite.CreateParameterProvider(TargetTest);
			if (IsNewConnection)
			{
				var connectionString = parameterProvider.ExpandParametersAndEnvironmentVariables(ConnectionString);
				var providerName = parameterProvider.ExpandParametersAndEnvironmentVariables(ProviderName);
				if (!ConnectionStringValidator.IsValid(connectionString))
				{
					DialogProvider.ShowError(Strings.SqlTestSuiteWizardControlViewModel_Commit_Connection_string_not_valid, Strings.SqlTestSuiteWizardControlViewModel_Commit_Please_enter_a_valid_connection_string);
					return;
				}
				if (!ConnectionStringValidator.IsValidProvider(providerName))
				{
					DialogProvider.ShowError(Strings.SqlTestSuiteWizardControlViewModel_Commit_Provider_not_valid, Strings.SqlTestSuiteWizardControlViewModel_Commit_Please_enter_a_valid_provider_name);
					return;
				}
			}
			else
			{
				if (SelectedConnection == null)
				{
					DialogProvider.ShowError(Strings.SqlTestSuiteWizardControlViewModel_Commit_No_existing_connection_selected, Strings.SqlTestSuiteWizardControlViewModel_Commit_Please_select_an_existing_connection);
					return;
				}
				// Copying the resolved values into `ConnectionString` and `ProviderName` is
				// required, because `LoadQueryColumns` reads those two properties rather than the
				// selected asset.
				ConnectionString = parameterProvider.GetTypedParameter(SelectedConnection.UniqueId, () => SelectedConnection.ConnectionString);
				ProviderName = parameterProvider.GetTypedParameter(SelectedConnection.UniqueId, () => SelectedConnection.ProviderInvariantName);
			}
			// Whitespace-only text counts as no query.
			if (string.IsNullOrWhiteSpace(Query))
			{
				DialogProvider.ShowError(Strings.SqlTestSuiteWizardControlViewModel_Commit_Query_not_valid, Strings.SqlTestSuiteWizardControlViewModel_Commit_Please_enter_a_valid_query);
				return;
			}

			LoadQueryColumns(onComplete, parameterProvider);
		}

		#endregion
	}
}
