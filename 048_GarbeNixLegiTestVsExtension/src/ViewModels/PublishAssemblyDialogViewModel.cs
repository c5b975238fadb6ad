/*
 * Drives a dialog where the user picks how a set of test suite files is published: a target (a
 * folder or a server), a results server, a build configuration, a results publishing mode and
 * whether to run tests afterwards. The constructor fills what it can without I/O, and OnLoaded
 * then reads every suite file on a background task and hands the servers, targets and parameter
 * sets it finds to the UI thread through BeginDispatch. The user can also add a server by address;
 * the address is normalized, checked for format and tested for connectivity before it is added.
 * Most setters raise change notifications and re-evaluate OkCommand, whose enablement comes from
 * OkValid, and Target turns the current selections into a PublishTargetConfiguration.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel.DataAnnotations;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Publishing;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.Core.Wrappers;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.VsExtension.ViewModels
{
	/// <summary>
	/// Background tasks never touch the bound collections directly; they collect into local lists
	/// and apply the results inside BeginDispatch.
	/// </summary>
	[ComVisible(false)]
	public class PublishAssemblyDialogViewModel : DialogViewModel
	{
		private readonly IDispatcher _dispatcher;
		private readonly IList<string> _legiTestFileNames;
		/// <summary>
		/// Holds one entry per loaded suite file, filled by OnLoaded's dispatched block, and is
		/// passed to every configuration that Target builds.
		/// </summary>
		private readonly IList<PublishableParameterSet> _parameterSets = new List<PublishableParameterSet>();
		private bool _isBusy;
		private EnumItemWrapper _selectedPublishingMode;
		private IPublishTarget _selectedPublishTarget;
		private string _selectedResultsServer;
		private string _selectedBuildConfiguration;
		private bool _folderConfigurationVisible;
		private bool _canRunTestsAfterPublish;
		private bool _runTestsAfterPublish;
		private string _targetPath;
		private string _newServerAddress;
		private bool _addingNewServer;

		/// <summary>
		/// Null file names or configuration names throw. The target list starts with only a folder
		/// target, and server targets arrive later from OnLoaded or AddNewServer.
		/// </summary>
		public PublishAssemblyDialogViewModel(IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, IList<string> legiTestFileNames, IEnumerable<string> configurationNames) : base(dispatcher, dialogProvider)
		{
			if (legiTestFileNames == null)
			{
				throw new ArgumentNullException("legiTestFileNames");
			}

			if (configurationNames == null)
			{
				throw new ArgumentNullException("configurationNames");
			}

			_dispatcher = dispatcher;

			_legiTestFileNames = legiTestFileNames;
			AvailableTargets = new ObservableCollection<IPublishTarget>(new[] { new FilePublishTarget() });
			AvailableServers = new ObservableCollection<string>();
			AvailableBuildConfigurations = new ObservableCollection<string>(configurationNames.Where(x => x != null));
			// Null names were dropped above. The default is the first name that contains
			// "Release", ignoring case, so {"Debug", "MyRelease"} picks "MyRelease". Otherwise it
			// is the first name, or null for an empty list, which keeps OkValid false.
			_selectedBuildConfiguration = AvailableBuildConfigurations.FirstOrDefault(x => x.IndexOf("Release", StringComparison.OrdinalIgnoreCase) >= 0) ?? AvailableBuildConfigurations.FirstOrDefault();
			SelectFolderCommand = new RelayCommand(SelectFolder);
			AddNewServerCommand = new RelayCommand(() =>
				{
					AddingNewServer = true;
				});
			AddNewServerCancelCommand = new RelayCommand(() =>
				{
					AddingNewServer = false;
				});
			// Enabled only while the add-server panel is open and the address is not blank. The
			// NewServerAddress setter re-raises this check.
			AddNewServerOkCommand = new RelayCommand(AddNewServer, () => AddingNewServer && !string.IsNullOrWhiteSpace(NewServerAddress));
			ResultsPublishingModes = new ObservableCollection<EnumItemWrapper>
			{
				new EnumItemWrapper(ResultsPublishingMode.SetAllToPublish, Resources.PublishAssemblyDialogViewModel_PublishAssemblyDialogViewModel_Set_all_suites_to_publish_results),
				new EnumItemWrapper(ResultsPublishingMode.SetAllToNotPublish, Resources.PublishAssemblyDialogViewModel_PublishAssemblyDialogViewModel_Set_all_suites_not_to_publish_results),
				new EnumItemWrapper(ResultsPublishingMode.DoNotChangeSettings, Resources.PublishAssemblyDialogViewModel_PublishAssemblyDialogViewModel_Do_not_change_suite_settings),
				new EnumItemWrapper(ResultsPublishingMode.RemoveSettings, Resources.PublishAssemblyDialogViewModel_PublishAssemblyDialogViewModel_Remove_suite_settings_to_inherit_global_configuration)
			};
			// The initial mode is SetAllToPublish, the first entry above.
			_selectedPublishingMode = ResultsPublishingModes.First();
		}

		private void SelectFolder()
		{
			string folder;
			// TargetPath changes only when the folder dialog returns true, so cancelling keeps the
			// previous path.
			if (DialogProvider.GetFolder(out folder, "target folder", string.Empty))
			{
				TargetPath = folder;
			}
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is marshalled")]
		public void OnLoaded()
		{
			// Set before the task starts and cleared by the dispatch in finally, whether loading
			// succeeded or failed.
			IsBusy = true;

			Task.Factory.StartNew(() =>
			{
				try
				{
					var targets = new List<IPublishTarget>();
					var servers = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
					var parameterSets = new List<PublishableParameterSet>();
					// If any file fails to load, the exception skips the dispatch below, so none
					// of the partly collected data is applied.
					CollectServersTargetsAndParameterSets(servers, targets, parameterSets);

					BeginDispatch(() =>
					{
						parameterSets.Each(_parameterSets.Add);
						// Sorted server targets are appended after the folder target added in the
						// constructor.
						targets.OrderBy(x => x.Name).Each(AvailableTargets.Add);
						servers.OrderBy(x => x).Each(AvailableServers.Add);

						// Preselects the alphabetically first server, or null when no file named
						// one, which leaves OK disabled.
						SelectedResultsServer = AvailableServers.FirstOrDefault();
					});
				}
				catch (Exception exc)
				{
					BeginDispatch(() => DialogProvider.ShowException(exc, "loading publish targets", false, typeof(PublishAssemblyDialogViewModel).Assembly));
				}
				finally
				{
					BeginDispatch(() => IsBusy = false);
				}
			});
		}

		/// <summary>
		/// Loads each file in order. A suite's own ServerUrl is used when set; only when it is
		/// blank does EffectiveServerUrl stand in. Each server seen for the first time adds one
		/// ServerPublishTarget. Every file adds one parameter set named after the file, so
		/// "C:\t\Login.legitest" gives "Login.legitestSettings".
		/// </summary>
		private void CollectServersTargetsAndParameterSets(HashSet<string> servers, List<IPublishTarget> targets, List<PublishableParameterSet> parameterSets)
		{
			foreach (var fileName in _legiTestFileNames)
			{
				var suite = new TestSuite();
				suite.LoadContentFrom(fileName);
				string server = suite.ServerUrl;
				if (!string.IsNullOrWhiteSpace(server) && servers.Add(server))
				{
					targets.Add(new ServerPublishTarget(server));
				}

				if (string.IsNullOrWhiteSpace(server))
				{
					server = suite.EffectiveServerUrl;
					if (!string.IsNullOrWhiteSpace(server) && servers.Add(server))
					{
						targets.Add(new ServerPublishTarget(server));
					}
				}

				parameterSets.Add(new PublishableParameterSet(Path.GetFileNameWithoutExtension(fileName) + ".legitestSettings", suite.UniqueId, suite.Parameters));
			}
		}

		public ObservableCollection<IPublishTarget> AvailableTargets { get; private set; }
		public ObservableCollection<string> AvailableServers { get; private set; }
		public ObservableCollection<EnumItemWrapper> ResultsPublishingModes { get; private set; }
		public ObservableCollection<string> AvailableBuildConfigurations { get; private set; }

		public RelayCommand SelectFolderCommand { get; private set; }

		public bool IsBusy
		{
			get { return _isBusy; }
			set
			{
				if (_isBusy == value)
				{
					return;
				}

				_isBusy = value;
				RaisePropertyChanged("IsBusy");
			}
		}

		public EnumItemWrapper SelectedPublishingMode
		{
			get { return _selectedPublishingMode; }
			set
			{
				if (_selectedPublishingMode == value)
				{
					return;
				}

				_selectedPublishingMode = value;
				RaisePropertyChanged("SelectedPublishingMode");
				OkCommand.RaiseCanExecuteChanged();
			}
		}

		public IPublishTarget SelectedPublishTarget
		{
			get { return _selectedPublishTarget; }
			set
			{
				if (_selectedPublishTarget == value)
				{
					return;
				}

				_selectedPublishTarget = value;
				// Only the folder target needs a path, so selecting it shows the folder options
				// and loads its stored path.
				var fileTarget = _selectedPublishTarget as FilePublishTarget;
				if (fileTarget != null)
				{
					// Writes the backing field directly, so the TargetPath setter does not copy
					// the value back into the target, and raises the notification by hand.
					_targetPath = fileTarget.TargetPath;
					RaisePropertyChanged("TargetPath");
					// Running tests after publish applies only to server targets. Choosing the
					// folder target clears the option, and CanRunTestsAfterPublish enables it only
					// for servers.
					RunTestsAfterPublish = false;
				}

				// Any target that is not a folder target, null included, allows running tests
				// after publishing.
				CanRunTestsAfterPublish = fileTarget == null;
				FolderConfigurationVisible = fileTarget != null;

				RaisePropertyChanged("SelectedPublishTarget");
				OkCommand.RaiseCanExecuteChanged();
			}
		}

		public string SelectedResultsServer
		{
			get { return _selectedResultsServer; }
			set
			{
				if (_selectedResultsServer == value)
				{
					return;
				}

				_selectedResultsServer = value;
				RaisePropertyChanged("SelectedResultsServer");
				OkCommand.RaiseCanExecuteChanged();
			}
		}

		public string SelectedBuildConfiguration
		{
			get { return _selectedBuildConfiguration; }
			set
			{
				if (_selectedBuildConfiguration == value)
				{
					return;
				}

				_selectedBuildConfiguration = value;
				RaisePropertyChanged("SelectedBuildConfiguration");
				OkCommand.RaiseCanExecuteChanged();
			}
		}

		public bool FolderConfigurationVisible
		{
			get { return _folderConfigurationVisible; }
			set
			{
				if (_folderConfigurationVisible == value)
				{
					return;
				}

				_folderConfigurationVisible = value;
				RaisePropertyChanged("FolderConfigurationVisible");
			}
		}

		public bool CanRunTestsAfterPublish
		{
			get { return _canRunTestsAfterPublish; }
			set
			{
				if (_canRunTestsAfterPublish == value)
				{
					return;
				}

				_canRunTestsAfterPublish = value;
				RaisePropertyChanged("CanRunTestsAfterPublish");
			}
		}

		public bool RunTestsAfterPublish
		{
			get { return _runTestsAfterPublish; }
			set
			{
				if (_runTestsAfterPublish == value)
				{
					return;
				}

				_runTestsAfterPublish = value;
				RaisePropertyChanged("RunTestsAfterPublish");
			}
		}

		public PublishTargetConfiguration Target
		{
			get
			{
				// Falls back to DoNotChangeSettings when no mode is selected.
				var resultsMode = ResultsPublishingMode.DoNotChangeSettings;
				if (SelectedPublishingMode != null)
				{
					resultsMode = (ResultsPublishingMode)SelectedPublishingMode.Item;
				}

				// A new configuration is built on each read, so it reflects the selections at the
				// moment it is read.
				var config = new PublishTargetConfiguration(_parameterSets)
				{
					ResultsMode = resultsMode,
					ResultsServerUrl = SelectedResultsServer,
					SelectedTarget = SelectedPublishTarget,
					BuildConfiguration = SelectedBuildConfiguration,
					RunTestsAfterPublish = RunTestsAfterPublish
				};

				return config;
			}
		}

		public string TargetPath
		{
			get { return _targetPath; }
			set
			{
				if (_targetPath == value)
				{
					return;
				}

				_targetPath = value;
				// Stores the path on the folder target too, so selecting another target and then
				// coming back restores it.
				var fileTarget = _selectedPublishTarget as FilePublishTarget;
				if (fileTarget != null)
				{
					fileTarget.TargetPath = _targetPath;
				}
				RaisePropertyChanged("TargetPath");
				OkCommand.RaiseCanExecuteChanged();
			}
		}

		public string NewServerAddress
		{
			get { return _newServerAddress; }
			set
			{
				if (_newServerAddress == value)
				{
					return;
				}

				_newServerAddress = value;
				RaisePropertyChanged("NewServerAddress");
				AddNewServerOkCommand.RaiseCanExecuteChanged();
			}
		}

		public bool AddingNewServer
		{
			get { return _addingNewServer; }
			set
			{
				if (_addingNewServer == value)
				{
					return;
				}

				// Opening the panel clears the previous address first. Closing it keeps the text.
				if (value)
				{
					NewServerAddress = string.Empty;
				}
				_addingNewServer = value;
				RaisePropertyChanged("AddingNewServer");
			}
		}

		[SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.Uri", Justification = "Is the way to check URI format")]
		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is marshalled")]
		private void AddNewServer()
		{
			if (!NewServerAddress.StartsWith("http://", StringComparison.OrdinalIgnoreCase)
			    && !NewServerAddress.StartsWith("https://", StringComparison.OrdinalIgnoreCase))
			{
				NewServerAddress = "http://" + NewServerAddress;
			}

			// A server that is already listed, matched ignoring case, is just selected as both
			// target and results server, and the panel closes without a network check.
			var existing = AvailableTargets.OfType<ServerPublishTarget>().FirstOrDefault(x => string.Equals(x.ServerAddress, NewServerAddress, StringComparison.OrdinalIgnoreCase));
			if (existing != null)
			{
				SelectedPublishTarget = existing;
				SelectedResultsServer = NewServerAddress;
				AddingNewServer = false;
				return;
			}

			try
			{
				// The Uri is built only for its format check. An invalid address shows an error
				// and leaves the panel open for editing.
				new Uri(NewServerAddress);
			}
			catch (UriFormatException exc)
			{
				DialogProvider.ShowError(Resources.PublishAssemblyDialogViewModel_AddNewServer_Invalid_server_address_entered_, string.Format(CultureInfo.CurrentCulture, Resources.PublishAssemblyDialogViewModel_AddNewServer_, NewServerAddress, exc.Message));
				return;
			}

			IsBusy = true;

			Task.Factory.StartNew(() =>
			{
				try
				{
					// The connectivity check runs off the UI thread. NewServerAddress is read here
					// from the task and again in the dispatched block.
					var client = Core.HostIntegration.ApiClientFactory.Create(NewServerAddress, false, _dispatcher);
					var success = client.VerifyConnectivity();

					BeginDispatch(() =>
					{
						if (success)
						{
							// Only a verified server is added, on the UI thread, through the
							// public overload.
							AddNewServer(NewServerAddress);
						}
						else
						{
							DialogProvider.ShowError(Strings.TestSuiteDesignerViewModel_ValidateServer_Invalid_server_URL_entered_, Strings.TestSuiteDesignerViewModel_ValidateServerTask_The_URL_entered_could_not_be_verified_as_a_LegiTest_server_instance_);    
						}
					});
				}
				catch (Exception exc)
				{
					BeginDispatch(() => DialogProvider.ShowException(exc, Resources.TestSuiteDesignerViewModel_ValidateServerTaskComplete_validating_server, true, GetType().Assembly));
				}
				finally
				{
					// Clears the busy flag through Dispatch, not BeginDispatch.
					Dispatch(() => IsBusy = false);
				}
			});
		}

		/// <summary>
		/// Does no prefix, duplicate or connectivity check. It adds the address as a new target and
		/// a new results server, selects both, and closes the panel.
		/// </summary>
		public void AddNewServer(string newServerAddress)
		{
			var target = new ServerPublishTarget(newServerAddress);
			AvailableTargets.Add(target);
			SelectedPublishTarget = target;
			AvailableServers.Add(newServerAddress);
			SelectedResultsServer = newServerAddress;
			AddingNewServer = false;
		}

		public RelayCommand AddNewServerCommand { get; private set; }
		public RelayCommand AddNewServerOkCommand { get; private set; }
		public RelayCommand AddNewServerCancelCommand { get; private set; }

		/// <summary>
		/// Every selection must be set, and the chosen target must report itself valid through its
		/// own IsValid.
		/// </summary>
		protected override bool OkValid()
		{
			return SelectedPublishingMode != null
				&& SelectedPublishTarget != null
				&& SelectedResultsServer != null
				&& SelectedPublishTarget.IsValid
				&& SelectedBuildConfiguration != null;
		}
	}
}
