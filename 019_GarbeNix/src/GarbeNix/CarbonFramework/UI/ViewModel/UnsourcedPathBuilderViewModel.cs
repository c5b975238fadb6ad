/*
 * View model of a path builder that first asks the user for a data source and then loads its
 * object tree in the background. The editor control holds the chosen provider entry and its
 * parameters. Next commits them, and on success a provider set is created and StartLoading reads
 * the root objects on a worker task, storing the root in the list that LoadCarbonTreeFunction
 * returns. SourceRequired and SourceAcquired track which stage the page is in, and a
 * PathBuilderShowSourceSelectorMessage resets them to the source stage.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using GalaSoft.MvvmLight.Command;
using GarbeNix.CarbonFramework.UI.Controls;
using GarbeNix.CarbonFramework.UI.Messages;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Activities;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
	public class UnsourcedPathBuilderViewModel : MessengerViewModel
	{
		public const string AbsolutePathModePropertyName = "AbsolutePathMode";
		public const string AppliesToPropertyName = "AppliesTo";
		public const string PathPropertyName = "Path";
		public const string SelectedObjectTypesPropertyName = "SelectedObjectTypes";
		public const string TypeSelectionModePropertyName = "TypeSelectionMode";

		private const string EmptyPromptPropertyName = "EmptyPrompt";

		private readonly ICarbonEditorControl _editorControl;
		/// <summary>
		/// Filled by StartLoading's continuation; LoadCarbonTreeFunction returns this same list
		/// instance, so its callers see later loads through it.
		/// </summary>
		private readonly IList<ICarbonObjectRoot> _loadedCarbonRoots = new List<ICarbonObjectRoot>();
		private bool _absolutePathMode;
		private Guid _appliesTo;
		private string _emptyPrompt;
		private bool _isLoading;
		private string _path;
		private ObservableCollection<string> _selectedObjectTypes;
		private ICarbonProviderEntry _selectedProviderEntry;
		private bool _sourceAcquired;
		private bool _sourceRequired;
		/// <summary>
		/// Disables NextCommand while a commit is pending, so Next cannot be started twice.
		/// </summary>
		private bool _nextCommandEnabled = true;
		private SelectionMode _typeSelectionMode = SelectionMode.Extended;

		public UnsourcedPathBuilderViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ICarbonEditorControl editorControl)
			: base(token, dispatcher, dialogProvider)
		{
			if(editorControl == null)
			{
				throw new ArgumentNullException("editorControl");
			}

			_editorControl = editorControl;

			// The provider set manager is initialized before its entries are read for
			// AvailableProviders.
			CarbonProviderSetManager.Initialize();

			AvailableProviders =
				CarbonProviderSetManager.ProviderEntries.OrderBy(x => x.DescriptiveName).ToList();

			_selectedObjectTypes = new ObservableCollection<string>();

			LoadCarbonTreeFunction = () => _loadedCarbonRoots;

			NextCommand = new RelayCommand(Next, () => _nextCommandEnabled);
			OkCommand = new RelayCommand(Ok);
			
			ReceiveMessage<PathBuilderShowSourceSelectorMessage>(ShowSourceSelector);

			// Set on the field, so no change notification is raised during construction; the page
			// starts in the source stage.
			_sourceRequired = true;
		}

		public bool AbsolutePathMode
		{
			get
			{
				return _absolutePathMode;
			}
			set
			{
				if(_absolutePathMode == value)
				{
					return;
				}

				_absolutePathMode = value;

				RaisePropertyChanged(AbsolutePathModePropertyName);
			}
		}

		public Guid AppliesTo
		{
			get
			{
				return _appliesTo;
			}
			set
			{
				if(_appliesTo == value)
				{
					return;
				}

				_appliesTo = value;

				RaisePropertyChanged(AppliesToPropertyName);
			}
		}

		public IList<ICarbonProviderEntry> AvailableProviders { get; private set; }

		public string EmptyPrompt
		{
			get
			{
				return _emptyPrompt;
			}
			set
			{
				if(_emptyPrompt == value)
				{
					return;
				}

				_emptyPrompt = value;

				RaisePropertyChanged(EmptyPromptPropertyName);
			}
		}

		[Localizable(false)]
		public bool IsLoading
		{
			get
			{
				return _isLoading;
			}
			set
			{
				if(_isLoading == value)
				{
					return;
				}

				_isLoading = value;

				RaisePropertyChanged("IsLoading");
			}
		}

		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is correct.")]
		public Func<IList<ICarbonObjectRoot>> LoadCarbonTreeFunction { get; private set; }

		public RelayCommand NextCommand { get; private set; }

		public RelayCommand OkCommand { get; private set; }

		[Localizable(false)]
		public string Path
		{
			get
			{
				return _path;
			}
			set
			{
				if(_path == value)
				{
					return;
				}

				_path = value;

				RaisePropertyChanged(PathPropertyName);
			}
		}

		[SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Is dependency property target.")]
		public ObservableCollection<string> SelectedObjectTypes
		{
			get
			{
				return _selectedObjectTypes;
			}
			set
			{
				if(_selectedObjectTypes == value)
				{
					return;
				}

				_selectedObjectTypes = value;

				RaisePropertyChanged(SelectedObjectTypesPropertyName);
			}
		}

		public ICarbonProviderEntry SelectedProviderEntry
		{
			get
			{
				return _selectedProviderEntry;
			}
			// Unlike the other setters, this one has no equality check and raises no
			// PropertyChanged; every assignment is forwarded to the editor control.
			set
			{
				_selectedProviderEntry = value;

				_editorControl.SetCarbonProviderEntry(_selectedProviderEntry);
			}
		}

		[Localizable(false)]
		public bool SourceAcquired
		{
			get
			{
				return _sourceAcquired;
			}
			set
			{
				if(_sourceAcquired == value)
				{
					return;
				}

				_sourceAcquired = value;

				RaisePropertyChanged("SourceAcquired");
			}
		}

		[Localizable(false)]
		public bool SourceRequired
		{
			get
			{
				return _sourceRequired;
			}
			set
			{
				if(_sourceRequired == value)
				{
					return;
				}

				_sourceRequired = value;

				RaisePropertyChanged("SourceRequired");
			}
		}

		public SelectionMode TypeSelectionMode
		{
			get
			{
				return _typeSelectionMode;
			}
			set
			{
				if(_typeSelectionMode == value)
				{
					return;
				}

				_typeSelectionMode = value;

				RaisePropertyChanged(TypeSelectionModePropertyName);
			}
		}

		public void ViewLoaded()
		{
			// When no source is required, the tree loads as soon as the view is shown; otherwise
			// loading waits for a successful Next.
			if(!SourceRequired)
			{
				StartLoading();	
			}
		}

		protected void Next()
		{
			// The flag is cleared before TryCommit, so if the editor calls CommitComplete
			// synchronously, its re-enabling is not overwritten afterwards.
			_nextCommandEnabled = false;

			NextCommand.RaiseCanExecuteChanged();

			_editorControl.TryCommit(CommitComplete);
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Providers are composed via MEF so could throw any exception.")]
		private void CommitComplete(bool commitOk)
		{
			_nextCommandEnabled = true;

			NextCommand.RaiseCanExecuteChanged();

			// A failed commit only re-enables Next, and the page stays on the source stage.
			if(commitOk)
			{
				try
				{
					// Creating the provider set here checks that the parameters load before the
					// stage changes; an exception from Create shows an error before SourceRequired
					// is cleared. LoaderFunction creates the set again on the worker task.
					CarbonProviderSetManager.Create(_editorControl.Entry.UniqueId, _editorControl.Parameters);

					SourceRequired = false;

					StartLoading();
				} 
				catch
				{
					DialogProvider.ShowError(
						Strings.UnsourcedPathBuilderViewModel_The_selected_provider_failed_to_load_,
						Strings.UnsourcedPathBuilderViewModel_Please_check_the_entered_parameters_and_try_again_);
				}
			}
		}

		[SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "GarbeNix.UI.Activities.ActivityMessageNode.#ctor(System.String,GarbeNix.Common.Messages.StatusMessageType)", Justification = "Place holder value")]
		private Tuple<ICarbonObjectRoot, ActivityMessageNode> LoaderFunction()
		{
			// Runs on a thread-pool task and touches no bindable properties; it reads the editor's
			// entry and parameters and returns the root together with the status node the reader
			// reported into.
			var providerSet = CarbonProviderSetManager.Create(_editorControl.Entry.UniqueId, _editorControl.Parameters);

			// The continuation checks this node's MessageType afterwards, and a Failure there
			// leads to the partial-load warning.
			var topLevelStatusMessage = new ActivityMessageNode("Root", StatusMessageType.Information);

			var rootNode = providerSet.ObjectReader.ReadObjects(topLevelStatusMessage);

			return new Tuple<ICarbonObjectRoot, ActivityMessageNode>(rootNode, topLevelStatusMessage);
		}

		private void Ok()
		{
			SendMessage(new PathBuilderOkMessage());
		}

		private void ShowSourceSelector(PathBuilderShowSourceSelectorMessage message)
		{
			// Clearing SourceAcquired and setting SourceRequired returns the page to the source
			// stage.
			SourceAcquired = false;
			SourceRequired = true;
		}

		private void StartLoading()
		{
			IsLoading = true;

			// The previous roots are dropped before the new load starts, so the list stays empty
			// while IsLoading is true.
			_loadedCarbonRoots.Clear();

			// The continuation runs on the synchronization context captured here, so StartLoading
			// must be called from a thread that has one, such as the UI thread, for the property
			// updates and dialogs to run there.
			Task.Factory.StartNew(LoaderFunction).ContinueWith(task =>
				{
					IsLoading = false;

					try
					{
						// A faulted task skips this branch and reports each inner exception
						// message on its own line; a cancelled task has neither a result nor an
						// exception, so only IsLoading is cleared.
						if(task.Status == TaskStatus.RanToCompletion)
						{
							_loadedCarbonRoots.Add(task.Result.Item1);

							var statusMessageNode = task.Result.Item2;

							SourceAcquired = true;

							// A partial read still counts as acquired: the root is kept and only a
							// warning is shown.
							if(statusMessageNode.MessageType == StatusMessageType.Failure)
							{
								DialogProvider.ShowWarning(Strings.UnsourcedPathBuilderViewModel_Source_partially_loaded, Strings.UnsourcedPathBuilderViewModel_One_or_more_child_items_could_not_be_accessed_while_loading_data_from_the_selected_source__The_objects_shown_in_the_path_builder_view_may_not_represent_all_available_objects_from_the_source_);
							}
						} 
						else if(task.Exception != null)
						{
							DialogProvider.ShowError(Strings.UnsourcedPathBuilderViewModel_Could_not_load_data_from_the_selected_source, string.Format(CultureInfo.CurrentCulture, Strings.UnsourcedPathBuilderViewModel_The_error_message_was_as_follows__0__0__1_, Environment.NewLine, task.Exception.InnerExceptions.Select(x => x.Message).Aggregate((x, y) => x + Environment.NewLine + y)));

							SourceRequired = true;
						}
					}
					catch(AggregateException ex)
					{
						// Any AggregateException raised inside the block is reported the same way
						// as the faulted branch, and the page returns to the source stage.
						DialogProvider.ShowError(Strings.UnsourcedPathBuilderViewModel_Could_not_load_data_from_the_selected_source, string.Format(CultureInfo.CurrentCulture, Strings.UnsourcedPathBuilderViewModel_The_error_message_was_as_follows__0__0__1_, Environment.NewLine, ex.InnerExceptions.Select(x => x.Message).Aggregate((x, y) => x + Environment.NewLine + y)));

						SourceRequired = true;
					}
				}, TaskScheduler.FromCurrentSynchronizationContext());
		}
	}
}
