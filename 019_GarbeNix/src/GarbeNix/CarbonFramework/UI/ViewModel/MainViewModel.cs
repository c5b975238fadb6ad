using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows;
using ComparisonDocumentation;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Events;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Options;
using GarbeNix.Common.Serialization;
using GarbeNix.CarbonFramework.ExpressionEval;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.CarbonFramework.UI.Views;
using GarbeNix.DocumentGen;
using GarbeNix.UI.Activities;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
	/// <summary>
	/// The central ViewModel for all embedded UI elements of the comparison view.
	/// This ViewModel supports changing sources and targets, as well as filtering the comparison results.
	/// </summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling",
		Justification = "Necessary")]
	public class MainViewModel : ViewModelBase
	{
		#region Constant and Data Fields

		private const string ComparisonProviderPropertyName = "ComparisonProvider";
		private const string GeneratingDocumentationPropertyName = "GeneratingDocumentation";

		/// <summary>
		/// This needs to be kept around so we can report it as the canned result manifest creator if a provider-
		/// based comparison needs to be cancelled and adjusted.
		/// </summary>
		private readonly Func<ResultManifest> _originalResultManifestCreator;

		private Visibility _comparisonPageVisibility = Visibility.Hidden;
		private IComparisonProvider _comparisonProvider;
		private bool _generatingDocumentation;
		private bool _isBusy;
		private bool _leftLoading;
		private ICarbonObjectRoot _leftRoot;
		private string _leftSource;
		private string _leftTitleAddition = string.Empty;
		private Visibility _loadingPageVisibility;
		private ComparisonManifest _manifest;
		private ResultManifest _resultManifest;

		private Func<ResultManifest> _resultManifestCreator;

		private Visibility _resultsPageVisibility = Visibility.Hidden;
		private bool _rightLoading;
		private ICarbonObjectRoot _rightRoot;
		private string _rightSource;
		private string _rightTitleAddition = string.Empty;
		private bool _showEqualObjects = true;
		private bool _showLeftOnlyObjects = true;
		private bool _showNotEqualObjects = true;
		private bool _showRightOnlyObjects = true;
		private ICarbonObjectWrapper _selectedNode;
		private ICarbonPropertyComparisonPair _selectedProperty;
		private Thread _worker;

		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the MainViewModel class.
		/// </summary>
		/// <param name="manifest">An object that describes how the comparison is to be conducted.</param>
		public MainViewModel(ComparisonManifest manifest) : this()
		{
			if (manifest == null) throw new ArgumentNullException("manifest");

			Manifest = manifest;
			ICarbonProviderSet leftProviderSet = CarbonProviderSetManager.Create(manifest.LeftUniqueId, manifest.LeftOptions);
			ICarbonProviderSet rightProviderSet = CarbonProviderSetManager.Create(manifest.RightUniqueId, manifest.RightOptions);
			// Services come from the left provider id only; the right provider does not affect
			// filtering, comparison or identification.
			InitializeServices(manifest.LeftUniqueId, manifest.LeftOptions);
			ComparisonProvider.IgnoreLineEndings = manifest.IgnoreLineEndings;
			ComparisonProvider.IgnoreCase = manifest.IgnoreCase;
			ComparisonProvider.TrimSpaces = manifest.TrimSpaces;
			_leftSource = string.Format(CultureInfo.CurrentCulture, Strings.MainViewModel_Live_metadata___0_,
				CarbonProviderSetManager.GetDescriptiveName(manifest.LeftUniqueId));
			_rightSource = string.Format(CultureInfo.CurrentCulture, Strings.MainViewModel_Live_metadata___0_,
				CarbonProviderSetManager.GetDescriptiveName(manifest.RightUniqueId));
			// The creator is kept in two fields; StartProcess puts _originalResultManifestCreator
			// back so a full reload from both live sources happens after side changes or
			// filtering.
			_originalResultManifestCreator = _resultManifestCreator = () => LoadResultManifestFromSources(leftProviderSet.ObjectReader, rightProviderSet.ObjectReader);
		}

		/// <summary>
		/// Initializes a new instance of the MainViewModel class.
		/// </summary>
		/// <param name="manifest">An object that describes how the comparison is to be conducted, and that
		/// includes an embedded set of previously generated result objects.</param>
		public MainViewModel(ResultManifest manifest) : this()
		{
			if (manifest == null) throw new ArgumentNullException("manifest");

			Manifest = manifest.ComparisonManifest;
			InitializeServices(Manifest.LeftUniqueId, Manifest.LeftOptions);
			ComparisonProvider.IgnoreLineEndings = Manifest.IgnoreLineEndings;
			ComparisonProvider.IgnoreCase = Manifest.IgnoreCase;
			ComparisonProvider.TrimSpaces = Manifest.TrimSpaces;
			_leftSource = string.Format(CultureInfo.CurrentCulture, Strings.MainViewModel_Stored_results___0_,
				CarbonProviderSetManager.GetDescriptiveName(Manifest.LeftUniqueId));
			_rightSource = string.Format(CultureInfo.CurrentCulture, Strings.MainViewModel_Stored_results___0_,
				CarbonProviderSetManager.GetDescriptiveName(Manifest.RightUniqueId));
			// Stored results need no loading: the creator just publishes the embedded roots and
			// returns the same manifest on each call.
			_originalResultManifestCreator = _resultManifestCreator = () =>
			                                                          {
			                                                          	LeftRoot = manifest.LeftRoot;
			                                                          	RightRoot = manifest.RightRoot;
																		return manifest;
			                                                          };
		}

		/// <summary>
		/// Initializes a new instance of the MainViewModel class.
		/// </summary>
		/// <param name="manifest">An object that describes how the comparison is to be conducted, and that
		/// describes external "live" sources that can be comparable.</param>
		public MainViewModel(LoadableResultManifest manifest) : this()
		{
			if (manifest == null) throw new ArgumentNullException("manifest");

			Manifest = manifest.ComparisonManifest;
			InitializeServices(Manifest.LeftUniqueId, Manifest.LeftOptions);
			ComparisonProvider.IgnoreLineEndings = Manifest.IgnoreLineEndings;
			ComparisonProvider.IgnoreCase = Manifest.IgnoreCase;
			ComparisonProvider.TrimSpaces = Manifest.TrimSpaces;
			_leftTitleAddition = FormatTitleAddition(manifest.LeftSource);
			_rightTitleAddition = FormatTitleAddition(manifest.RightSource);
			_leftSource = string.Format(CultureInfo.CurrentCulture, Strings.MainViewModel_DOC_xPress_Metabase___0_, manifest.LeftSource.SourceName);
			_rightSource = string.Format(CultureInfo.CurrentCulture, Strings.MainViewModel_DOC_xPress_Metabase___0_, manifest.RightSource.SourceName);
			// Stored starting points replace the "/." defaults that the private constructor set.
			LeftSelector = manifest.LeftSource.StartingPoint;
			RightSelector = manifest.RightSource.StartingPoint;
			_originalResultManifestCreator = _resultManifestCreator = () => LoadResultManifestFromSources(manifest.LeftSource.Loader, manifest.RightSource.Loader);
		}

		/// <summary>
		/// Prevents a default instance of the MainViewModel class from being created.
		/// </summary>
		private MainViewModel()
		{
			// Each command can only run while no comparison is going on; IsBusy raises
			// CanExecuteChanged for StartProcess and ExportResults only.
			StartProcess = new RelayCommand(RunProcess, () => !IsBusy);
			ChangeLeftSide = new RelayCommand(ChangeLeft, () => !IsBusy);
			ChangeRightSide = new RelayCommand(ChangeRight, () => !IsBusy);
			UpdateFilter = new RelayCommand(RunUpdateFilter, () => !IsBusy);
			// Export writes the last result manifest; before a comparison completes
			// _resultManifest is still null.
			ExportResults = new RelayCommand<string>(x => _resultManifest.SaveContentTo(x), x => !IsBusy && _resultManifest != null);
			FilterObjectTypeForProvider = new RelayCommand<ICarbonObjectWrapper>(AddObjectTypeForProviderFilter);
			FilterObjectTypeForSession = new RelayCommand<ICarbonObjectWrapper>(AddObjectTypeForSessionFilter);
			FilterPropertyOnAllObjectTypesForProvider = new RelayCommand<ICarbonObjectWrapper>(AddPropertyOnAllObjectTypesForProviderFilter);
			FilterPropertyOnAllObjectTypesForSession = new RelayCommand<ICarbonObjectWrapper>(AddPropertyOnAllObjectTypesForSessionFilter);
			FilterPropertyOnObjectTypeForProvider = new RelayCommand<ICarbonObjectWrapper>(AddPropertyOnObjectTypeForProviderFilter);
			FilterPropertyOnObjectTypeForSession = new RelayCommand<ICarbonObjectWrapper>(AddPropertyOnObjectTypeForSessionFilter);
			LeftSelector = "/.";
			RightSelector = "/.";
			// The help compiler path points under the 32-bit Program Files folder; the user can
			// change both paths in the documentation dialog.
			DefaultOutputFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + @"\Change Documentation";
			ChmCompilerFileName = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) + @"\HTML Help Workshop\hhc.exe";
		}

		#endregion

		#region Public Events

		/// <summary>
		/// Occurs when the ViewModel encounters an unrecoverable error.
		/// </summary>
		public event EventHandler<ErrorEventArgs> ErrorEncountered;

		/// <summary>
		/// Occurs when the system determines that the comparison objects have changed configuration.
		/// </summary>
		public event EventHandler<EventArgs> ManifestModified;

		/// <summary>
		/// Occurs when the system has new status information that should be displayed to the user.
		/// </summary>
		public event EventHandler<StatusMessageEventArgs> StatusUpdated;

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets or sets a value indicating whether to automatically open generated documentation after it is completed.
		/// </summary>
		public bool AutoOpenDocumentation { get; set; }

		/// <summary>
		/// Gets the command used to change the object tree to be used in the left (source) position in the comparison.
		/// </summary>
		public RelayCommand ChangeLeftSide { get; private set; }

		/// <summary>
		/// Gets the command used to change the object tree to be used in the right (target) position in the comparison.
		/// </summary>
		public RelayCommand ChangeRightSide { get; private set; }

		/// <summary>
		/// Gets or sets a value indicating the location of the HTML help compiler executable file.
		/// </summary>
		public string ChmCompilerFileName { get; set; }

		/// <summary>
		/// Gets the name of the visibility state for the comparison panel.
		/// </summary>
		public Visibility ComparisonPageVisibility
		{
			get { return _comparisonPageVisibility; }
			private set
			{
				if (_comparisonPageVisibility != value)
				{
					_comparisonPageVisibility = value;
					RaisePropertyChanged("ComparisonPageVisibility");
				}
			}
		}

		/// <summary>
		/// Gets or sets the comparison provider that determines which objects are to be compared with each other.
		/// </summary>
		public IComparisonProvider ComparisonProvider
		{
			get { return _comparisonProvider; }
			set
			{
				if (_comparisonProvider == value) return;
				_comparisonProvider = value;
				RaisePropertyChanged(ComparisonProviderPropertyName);
			}
		}

		/// <summary>
		/// Gets or sets the default folder where generated documentation files will be saved.
		/// </summary>
		public string DefaultOutputFolder { get; set; }

		/// <summary>
		/// Gets the dialog provider instance that provides message boxes and other dialogs to the view model.
		/// </summary>
		public IExtendedDialogProvider DialogProvider { get; set; }

		/// <summary>
		/// Gets the dispatcher instance that the view model should use to cross threads from a background comparison
		/// </summary>
		public IDispatcher Dispatcher { get; set; }

		/// <summary>
		/// Gets the command used to export the results of the comparison to a file.
		/// </summary>
		public RelayCommand<string> ExportResults { get; private set; }

		/// <summary>
		///Gets the command used to add an object type filter as a result of a user intent within the view model.
		/// </summary>
		public RelayCommand<ICarbonObjectWrapper> FilterObjectTypeForProvider { get; private set; }

		/// <summary>
		/// Gets the command used to add an object type filter as a result of a user intent within the view model.
		/// </summary>
		public RelayCommand<ICarbonObjectWrapper> FilterObjectTypeForSession { get; private set; }

		/// <summary>
		///Gets the command used to add a property filter as a result of a user intent within the view model.
		/// </summary>
		public RelayCommand<ICarbonObjectWrapper> FilterPropertyOnAllObjectTypesForProvider { get; private set; }

		/// <summary>
		/// Gets the command used to add a property filter as a result of a user intent within the view model.
		/// </summary>
		public RelayCommand<ICarbonObjectWrapper> FilterPropertyOnAllObjectTypesForSession { get; private set; }

		/// <summary>
		///Gets the command used to add a property filter as a result of a user intent within the view model.
		/// </summary>
		public RelayCommand<ICarbonObjectWrapper> FilterPropertyOnObjectTypeForProvider { get; private set; }

		/// <summary>
		/// Gets the command used to add a property filter as a result of a user intent within the view model.
		/// </summary>
		public RelayCommand<ICarbonObjectWrapper> FilterPropertyOnObjectTypeForSession { get; private set; }

		/// <summary>
		/// Gets the filter provider instance being used to prune content out of the comparison results.
		/// </summary>
		public IFilterProvider FilterProvider { get; private set; }

		/// <summary>
		/// Gets a value indicating whether the system is in the process of generating documentation, in which case
		/// it should not allow additional actions from the user.
		/// </summary>
		public bool GeneratingDocumentation
		{
			get { return _generatingDocumentation; }
			set
			{
				if (_generatingDocumentation == value) return;
				_generatingDocumentation = value;
				RaisePropertyChanged(GeneratingDocumentationPropertyName);
			}
		}

		/// <summary>
		/// Gets the identification provider instance being used to identify and index objects that have been found.
		/// </summary>
		public IIdentificationProvider IdentificationProvider { get; private set; }

		/// <summary>
		/// Gets or sets a value indicating whether to show a busy indicator on the view.
		/// </summary>
		public bool IsBusy
		{
			get { return _isBusy; }
			set
			{
				if (_isBusy != value)
				{
					_isBusy = value;
					RaisePropertyChanged("IsBusy");
					StartProcess.RaiseCanExecuteChanged();
					ExportResults.RaiseCanExecuteChanged();
				}
			}
		}

		/// <summary>
		/// Gets a value indicating whether the left hand side is currently loading.
		/// </summary>
		public bool LeftLoading
		{
			get { return _leftLoading; }
			set
			{
				if (_leftLoading != value)
				{
					_leftLoading = value;
					RaisePropertyChanged("LeftLoading");
				}
			}
		}

		/// <summary>
		/// Gets the left hand side ("source") object tree that was enumerated.
		/// </summary>
		public ICarbonObjectRoot LeftRoot
		{
			get { return _leftRoot; }
			private set
			{
				// Assigning always raises the title notification, because the title also uses
				// _leftTitleAddition, which may change with the same root.
				_leftRoot = value;
				RaisePropertyChanged("LeftRootTitle");
			}
		}

		/// <summary>
		/// Gets the label to use when describing the left hand side ("source") object tree that was enumerated.
		/// </summary>
		public string LeftRootTitle
		{
			get { return LeftRoot == null ? string.Empty : LeftRoot.ObjectName + _leftTitleAddition; }
		}

		/// <summary>
		/// Gets a string expression indicating the starting point in the left hand side object tree to be used
		/// for the comparison.
		/// </summary>
		public string LeftSelector { get; private set; }

		/// <summary>
		/// Gets the name of the visibility state for the loading panel.
		/// </summary>
		public Visibility LoadingPageVisibility
		{
			get { return _loadingPageVisibility; }
			private set
			{
				if (_loadingPageVisibility != value)
				{
					_loadingPageVisibility = value;
					RaisePropertyChanged("LoadingPageVisibility");
				}
			}
		}

		/// <summary>
		/// Gets an object that describes how the comparison is to be conducted.
		/// </summary>
		public ComparisonManifest Manifest
		{
			get { return _manifest; }
			private set
			{
				_manifest = value;
				// ManifestModified is raised on every assignment, even when the same manifest is
				// set again.
				ManifestModified.Raise(this);
			}
		}

		/// <summary>
		/// Gets the name of the visibility state for the results panel.
		/// </summary>
		public Visibility ResultsPageVisibility
		{
			get { return _resultsPageVisibility; }
			private set
			{
				if (_resultsPageVisibility != value)
				{
					_resultsPageVisibility = value;
					RaisePropertyChanged("ResultsPageVisibility");
				}
			}
		}

		/// <summary>
		/// Gets a value indicating whether the right hand side is currently loading.
		/// </summary>
		public bool RightLoading
		{
			get { return _rightLoading; }
			set
			{
				if (_rightLoading != value)
				{
					_rightLoading = value;
					RaisePropertyChanged("RightLoading");
				}
			}
		}

		/// <summary>
		/// Gets the right hand side ("target") object tree that was enumerated.
		/// </summary>
		public ICarbonObjectRoot RightRoot
		{
			get { return _rightRoot; }
			private set
			{
				_rightRoot = value;
				RaisePropertyChanged("RightRootTitle");
			}
		}

		/// <summary>
		/// Gets the label to use when describing the right hand side ("target") object tree that was enumerated.
		/// </summary>
		public string RightRootTitle
		{
			get { return RightRoot == null ? string.Empty : RightRoot.ObjectName + _rightTitleAddition; }
		}

		/// <summary>
		/// Gets a string expression indicating the starting point in the right hand side object tree to be used
		/// for the comparison.
		/// </summary>
		public string RightSelector { get; private set; }

		/// <summary>
		/// Gets the collection of comparison nodes that describe where objects were and how they may have changed.
		/// </summary>
		public ObservableCollection<ICarbonObjectWrapper> Root { get; private set; }

		/// <summary>
		/// Gets or sets the result node that the user has selected in the results tree-grid in the UI.
		/// </summary>
		[SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Must be read-write for the UI to work.")]
		public ICarbonObjectWrapper SelectedNode
		{
			get
			{
				return _selectedNode;
			}
			set
			{
				if (_selectedNode != value)
				{
					_selectedNode = value;
					RaisePropertyChanged("SelectedNode");
					RaisePropertyChanged("SelectedNodeObjectCommandVisibility");
					RaisePropertyChanged("SelectedNodePropertyCommandVisibility");
					// Setting the node also replaces the selected property with the node's own
					// property, or null when the node is cleared.
					SelectedProperty = (_selectedNode == null) ? null : _selectedNode.Property;
				}
			}
		}

		/// <summary>
		/// Gets the visibility mode for the selected node commands that pertain to objects.
		/// </summary>
		public Visibility SelectedNodeObjectCommandVisibility
		{
			get { return _selectedProperty == null ? Visibility.Visible : Visibility.Collapsed; }
		}

		/// <summary>
		/// Gets the visibility mode for the selected node commands that pertain to properties.
		/// </summary>
		public Visibility SelectedNodePropertyCommandVisibility
		{
			get { return _selectedProperty != null ? Visibility.Visible : Visibility.Collapsed; }
		}

		/// <summary>
		/// Gets or sets the result property that the user has selected in the comparison property grid control in the UI.
		/// </summary>
		public ICarbonPropertyComparisonPair SelectedProperty
		{
			get
			{
				return _selectedProperty;
			}
			set
			{
				if (_selectedProperty != value)
				{
					_selectedProperty = value;
					RaisePropertyChanged("SelectedProperty");
				}
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether to show detail nodes that indicate that objects are equal between
		/// the sources.
		/// </summary>
		public bool ShowEqualObjects
		{
			get
			{
				return _showEqualObjects;
			}
			set
			{
				_showEqualObjects = value;
				SetContentFilter();
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether to show detail nodes that indicate that objects exist in the
		/// left source, but not in the right source.
		/// </summary>
		public bool ShowLeftOnlyObjects
		{
			get
			{
				return _showLeftOnlyObjects;
			}
			set
			{
				_showLeftOnlyObjects = value;
				SetContentFilter();
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether to show detail nodes that indicate that objects are not equal
		/// between the sources.
		/// </summary>
		public bool ShowNotEqualObjects
		{
			get
			{
				return _showNotEqualObjects;
			}
			set
			{
				_showNotEqualObjects = value;
				SetContentFilter();
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether to show detail nodes that indicate that objects exist in the
		/// right source, but not in the left source.
		/// </summary>
		public bool ShowRightOnlyObjects
		{
			get
			{
				return _showRightOnlyObjects;
			}
			set
			{
				_showRightOnlyObjects = value;
				SetContentFilter();
			}
		}

		/// <summary>
		/// Gets the command used to start the comparison process.
		/// </summary>
		public RelayCommand StartProcess { get; private set; }

		/// <summary>
		/// Gets the command used to update the filter configuration and modify the view of the tree in the view model.
		/// </summary>
		public RelayCommand UpdateFilter { get; private set; }

		#endregion

		#region Internal Properties

		/// <summary>
		/// Gets the comparison pair instance that is the root of the result tree.
		/// </summary>
		internal ICarbonComparisonPair RootComparisonPair { get; private set; }

		#endregion

		#region Private Properties

		private ProcessPage CurrentPage
		{
			set
			{
				// Exactly one of the three pages is visible for any ProcessPage value; the other
				// two are hidden, not collapsed.
				LoadingPageVisibility = value == ProcessPage.LoadingContainers ? Visibility.Visible : Visibility.Hidden;
				ComparisonPageVisibility = value == ProcessPage.ComparingContainers ? Visibility.Visible : Visibility.Hidden;
				ResultsPageVisibility = value == ProcessPage.ShowingResults ? Visibility.Visible : Visibility.Hidden;
			}
		}

		#endregion


		#region Public Methods

		/// <summary>
		/// Gets a formatted addition to be attached to object tree names that explain when the details were snapshot.
		/// </summary>
		/// <param name="source">The source for which to generate the addition.</param>
		/// <returns>A string that is a more-appropriate specificiation of the underlying source.</returns>
		public static string FormatTitleAddition(LoadableResultSource source)
		{
			if (source == null) throw new ArgumentNullException("source");
			// Snapshot times are stored in UTC and shown in local time with the general "G"
			// pattern of the current culture.
			return " @ " + source.SnapshotTimeUtc.ToLocalTime().ToString("G", CultureInfo.CurrentCulture);
		}

		/// <summary>
		/// Provides a user interface to change the comparison provider set that is used on the left hand side of
		/// the comparison currently being viewed and overwrites state in the view model to reflect this operation.
		/// </summary>
		public void ChangeLeft()
		{
			// The picker is seeded with the opposite side's provider entry, here the right one,
			// when choosing a new left side.
			using (var sourcePicker = new SourcePicker(CarbonProviderSetManager.FindById(Manifest.RightUniqueId)))
			{
				if (sourcePicker.ShowDialog() == System.Windows.Forms.DialogResult.OK)
				{
					HandleChangeLeft(sourcePicker.SelectedEntry.UniqueId, sourcePicker.Parameters);
				}
			}
		}

		/// <summary>
		/// Provides a user interface to change the left hand side starting point for the comparison being viewed.
		/// </summary>
		public void ChangeLeftSideStartPoint()
		{
			var itemSelector = new TreeItemSelector(LeftRoot);
			bool? result = itemSelector.ShowDialog();
			HandleStartpointChange(result, itemSelector.SelectedPath, false);
		}

		/// <summary>
		/// Changes the left hand side of the comparison to the given source.
		/// </summary>
		/// <param name="source">The new source for the left hand side.</param>
		public void ChangeLeftTo(LoadableResultSource source)
		{
			Manifest = new ComparisonManifest(Manifest.ComparisonName, source.ProviderUniqueId, source.ProviderCreationParameters,
				Manifest.RightUniqueId, Manifest.RightOptions);
			// Services are rebuilt because the left provider id decides them; ChangeRightTo and
			// HandleChangeRight skip this for the same reason.
			InitializeServices(Manifest.LeftUniqueId, Manifest.LeftOptions);
			_leftSource = string.Format(CultureInfo.CurrentCulture, Strings.MainViewModel_DOC_xPress_Metabase___0_, source.SourceName);
			// Only the changed side is reloaded when the creator runs; the other side's root and
			// selector are carried over into the new ResultManifest.
			_resultManifestCreator = () =>
			                         {
			                         	LeftLoading = true;
			                         	_leftTitleAddition = FormatTitleAddition(source);
			                         	LeftRoot = source.Loader();
			                         	LeftSelector = source.StartingPoint;
			                         	StatusUpdated.Raise(this, new StatusMessageEventArgs(new StatusMessage(StatusMessageType.Information, Strings.MainViewModel_Loading_of_left_hand_side_complete_)));
			                         	LeftLoading = false;
										return new ResultManifest(Manifest, LeftRoot, RightRoot, LeftSelector, RightSelector);
			                         };
			CurrentPage = ProcessPage.LoadingContainers;
			RunProcessThreaded();
		}

		/// <summary>
		/// Provides a user interface to change the comparison provider set that is used on the right hand side of
		/// the comparison currently being viewed and overwrites state in the view model to reflect this operation.
		/// </summary>
		public void ChangeRight()
		{
			// The picker is seeded with the left side's provider entry when choosing a new right
			// side.
			using (var sourcePicker = new SourcePicker(CarbonProviderSetManager.FindById(Manifest.LeftUniqueId)))
			{
				if (sourcePicker.ShowDialog() == System.Windows.Forms.DialogResult.OK)
				{
					HandleChangeRight(sourcePicker.SelectedEntry.UniqueId, sourcePicker.Parameters);
				}
			}
		}

		/// <summary>
		/// Provides a user interface to change the right hand side starting point for the comparison being viewed.
		/// </summary>
		public void ChangeRightSideStartPoint()
		{
			var itemSelector = new TreeItemSelector(RightRoot);
			bool? result = itemSelector.ShowDialog();
			HandleStartpointChange(result, itemSelector.SelectedPath, true);
		}

		/// <summary>
		/// Changes the right hand side of the comparison to the given source.
		/// </summary>
		/// <param name="source">The new source for the right hand side.</param>
		public void ChangeRightTo(LoadableResultSource source)
		{
			Manifest = new ComparisonManifest(Manifest.ComparisonName, Manifest.LeftUniqueId, Manifest.LeftOptions,
				source.ProviderUniqueId, source.ProviderCreationParameters);
			_rightSource = string.Format(CultureInfo.CurrentCulture, Strings.MainViewModel_DOC_xPress_Metabase___0_, source.SourceName);
			_resultManifestCreator = () =>
			                         {
			                         	RightLoading = true;
			                         	_rightTitleAddition = FormatTitleAddition(source);
			                         	RightRoot = source.Loader();
			                         	RightSelector = source.StartingPoint;
			                         	StatusUpdated.Raise(this, new StatusMessageEventArgs(new StatusMessage(StatusMessageType.Information, Strings.MainViewModel_Loading_of_right_hand_side_complete_)));
			                         	RightLoading = false;
										return new ResultManifest(Manifest, LeftRoot, RightRoot, LeftSelector, RightSelector);
			                         };
			CurrentPage = ProcessPage.LoadingContainers;
			RunProcessThreaded();
		}

		/// <summary>
		/// Generates documentation about the comparison being viewed.
		/// </summary>
		public void GenerateDocument()
		{
			var dialog = DialogProvider.ApplyOwner(new GenerateDocumentationDialog(_manifest.ComparisonName, DefaultOutputFolder, ChmCompilerFileName));
			bool? result = dialog.ShowDialog();
			if (result != null && (bool)result)
			{
				HandleGenerateDocument(dialog.Outputs, dialog.DocumentTitle);
			}
		}

		#endregion

		#region Internal Methods

		/// <summary>
		/// Changes the left hand side of the comparison to the given source information without user interaction.
		/// </summary>
		/// <param name="newUniqueId">The unique identifier to load for the new left hand side.</param>
		/// <param name="newParameters">The creation parameters for the new left hand side.</param>
		internal void HandleChangeLeft(Guid newUniqueId, IOptionGroup newParameters)
		{
			Manifest = new ComparisonManifest(Manifest.ComparisonName, newUniqueId, newParameters,
				Manifest.RightUniqueId, Manifest.RightOptions);
			_leftSource = string.Format(CultureInfo.CurrentCulture, Strings.MainViewModel_Live_metadata___0_,
				CarbonProviderSetManager.GetDescriptiveName(Manifest.LeftUniqueId));
			ICarbonProviderSet leftProviderSet = CarbonProviderSetManager.Create(Manifest.LeftUniqueId, Manifest.LeftOptions);
			InitializeServices(Manifest.LeftUniqueId, Manifest.LeftOptions);
			_resultManifestCreator = () =>
			                         {
			                         	LeftLoading = true;
			                         	LeftRoot = leftProviderSet.ObjectReader.ReadObjects();
			                         	// A new live source always restarts from the tree root
			                         	// selector "/.".
			                         	LeftSelector = "/.";
			                         	StatusUpdated.Raise(this, new StatusMessageEventArgs(new StatusMessage(StatusMessageType.Information, Strings.MainViewModel_Loading_of_left_hand_side_complete_)));
			                         	LeftLoading = false;
										return new ResultManifest(Manifest, LeftRoot, RightRoot, LeftSelector, RightSelector);
			                         };
			CurrentPage = ProcessPage.LoadingContainers;
			RunProcessThreaded();
		}

		/// <summary>
		/// Changes the right hand side of the comparison to the given source information without user interaction.
		/// </summary>
		/// <param name="newUniqueId">The unique identifier to load for the new right hand side.</param>
		/// <param name="newParameters">The creation parameters for the new right hand side.</param>
		internal void HandleChangeRight(Guid newUniqueId, IOptionGroup newParameters)
		{
			Manifest = new ComparisonManifest(Manifest.ComparisonName, Manifest.LeftUniqueId, Manifest.LeftOptions,
				newUniqueId, newParameters);
			ICarbonProviderSet rightProviderSet = CarbonProviderSetManager.Create(Manifest.RightUniqueId, Manifest.RightOptions);
			_rightSource = string.Format(CultureInfo.CurrentCulture, Strings.MainViewModel_Live_metadata___0_,
				CarbonProviderSetManager.GetDescriptiveName(Manifest.RightUniqueId));
			_resultManifestCreator = () =>
			                         {
			                         	RightLoading = true;
			                         	RightRoot = rightProviderSet.ObjectReader.ReadObjects();
			                         	RightSelector = "/.";
			                         	StatusUpdated.Raise(this, new StatusMessageEventArgs(new StatusMessage(StatusMessageType.Information, Strings.MainViewModel_Loading_of_right_hand_side_complete_)));
			                         	RightLoading = false;
										return new ResultManifest(Manifest, LeftRoot, RightRoot, LeftSelector, RightSelector);
			                         };
			CurrentPage = ProcessPage.LoadingContainers;
			RunProcessThreaded();
		}

		/// <summary>
		/// Orchestrates the process of generating documentation and handles cleanup and behaviors after it has completed.
		/// </summary>
		/// <param name="outputs">The various documentation outputs that the user has checked for generation.</param>
		/// <param name="documentTitle">The title of the generated documentation.</param>
		internal void HandleGenerateDocument(IEnumerable<DocumentationOutput> outputs, string documentTitle)
		{
			// The user may have changed visibility existing on the tree in the documentation-generation dialog,
			// but the visibility mask that controlled the original tree cannot be used because it doesn't match
			// the captured comparison pair in "RootComparisonPair". Set it to all differing content, and set it
			// back when the request is completed.
			ChildContentStates visibilityMask = RootComparisonPair.VisibilityMask;
			// Generation needs every differing item whatever the on-screen filter is, so equal
			// items are left out and the three difference states are included.
			RootComparisonPair.VisibilityMask = ChildContentStates.NotEqual | ChildContentStates.LeftOnly | ChildContentStates.RightOnly;

			// Request the document generation.
			var outputList = new List<DocumentationOutput>(outputs);
			var request = new ComparisonDocumentRequest(documentTitle, outputList, RootComparisonPair, LeftRootTitle, _leftSource, RightRootTitle, _rightSource);
			ActivityManager.Start(new ComparisonDocumentGenerationActivity(request),
				x => OnDocumentGenerationComplete(x, visibilityMask, request));
			// GeneratingDocumentation is set after Start; OnDocumentGenerationComplete clears it
			// again on the dispatcher.
			GeneratingDocumentation = true;
		}

		internal void HandleStartpointChange(bool? result, string path, bool isRightSelector)
		{
			// A cancelled or closed selector dialog, null or false, keeps the current selectors
			// and starts no refresh.
			if (result == null || !(bool)result) return;

			if (isRightSelector)
			{
				RightSelector = path;
			}
			else
			{
				LeftSelector = path;
			}
			// Changing the starting point recompares the roots already loaded without reading
			// either source again.
			RefreshInPlace();
		}

		#endregion

		#region Protected Methods

		/// <summary>
		/// Informs the form that a property of this object has changed. The form should use this information
		/// to update the display.
		/// </summary>
		/// <remarks>
		/// This method is sealed because it is never valid to extend this method.
		/// </remarks>
		/// <param name="propertyName">The name of the property.</param>
		public sealed override void RaisePropertyChanged(string propertyName)
		{
			base.RaisePropertyChanged(propertyName);
		}

		#endregion

		#region Private Methods

		private static ICarbonObject GetSelectedRoot(ICarbonObject root, string selector)
		{
			try
			{
				// Only PathParseException is caught; any other exception from GetObjectByPath
				// reaches RunProcessInternal.
				return root.GetObjectByPath(selector);
			}
			catch (PathParseException)
			{
				// This case is expected when a comparison provider set is being used and intentionally doesn't
				// have access to the underlying objects that the selector is targeting. In this situation, gracefully
				// and silently return null and let the calling code handle recovery.
				return null;
			}
		}

		private static ICarbonObjectRoot RetargetSelectedRoot(ICarbonObject root, string selector)
		{
			try
			{
				ICarbonObject result = root.GetObjectByPath(selector);
				// When the selector resolves to the root itself, that root is reused if it already
				// is an ICarbonObjectRoot; otherwise the object goes through CarbonWriter and
				// CarbonReader to become a standalone root for indexing.
				if (result == root) return root as ICarbonObjectRoot ??
					CarbonReader.ConvertTree(CarbonWriter.ConvertTree(result));
				return CarbonReader.ConvertTree(CarbonWriter.ConvertTree(result));
			}
			catch (PathParseException)
			{
				// This case is expected when a comparison provider set is being used and intentionally doesn't
				// have access to the underlying objects that the selector is targeting. In this situation, gracefully
				// and silently return null and let the calling code handle recovery.
				return null;
			}
		}

		private void AddObjectTypeForProviderFilter(ICarbonObjectWrapper pair)
		{
			FilterProvider.AddObjectFilter(pair.ObjectTypeName, true);
			RunUpdateFilter();
		}

		private void AddObjectTypeForSessionFilter(ICarbonObjectWrapper pair)
		{
			FilterProvider.AddObjectFilter(pair.ObjectTypeName, false);
			RunUpdateFilter();
		}

		private void AddPropertyOnAllObjectTypesForProviderFilter(ICarbonObjectWrapper pair)
		{
			FilterProvider.AddPropertyFilter(pair.PropertyKey, true);
			RunUpdateFilter();
		}

		private void AddPropertyOnAllObjectTypesForSessionFilter(ICarbonObjectWrapper pair)
		{
			FilterProvider.AddPropertyFilter(pair.PropertyKey, false);
			RunUpdateFilter();
		}

		private void AddPropertyOnObjectTypeForProviderFilter(ICarbonObjectWrapper pair)
		{
			FilterProvider.AddPropertyFilter(pair.ObjectTypeName, pair.PropertyKey, true);
			RunUpdateFilter();
		}

		private void AddPropertyOnObjectTypeForSessionFilter(ICarbonObjectWrapper pair)
		{
			FilterProvider.AddPropertyFilter(pair.ObjectTypeName, pair.PropertyKey, false);
			RunUpdateFilter();
		}

		private ICarbonObjectWrapper Compose(ICarbonComparisonPair node)
		{
			// Wrappers take the root pair's current mask, so the mask must be set before Compose
			// is called.
			return new CarbonObjectWrapper(node, RootComparisonPair.VisibilityMask, FilterProvider);
		}

		private void InitializeServices(Guid providerUniqueId, IOptionGroup providerCreationOptions)
		{
			if (CarbonProviderSetManager.FindById(providerUniqueId) != null)
			{
				ICarbonProviderSet results = CarbonProviderSetManager.Create(providerUniqueId, providerCreationOptions);
				FilterProvider = results.ComparisonProvider.FilterProvider;
				ComparisonProvider = results.ComparisonProvider;
				IdentificationProvider = results.IdentificationProvider;
			}
			else
			{
				ProviderDetail detail = WellKnownRegister.Providers.For(providerUniqueId);
				// Unknown providers get default services; a provider missing from the register
				// gets Guid.Empty as its compatibility group.
				FilterProvider = new FilterProvider(detail == null ? Guid.Empty : detail.CompatibilityGroupId);
				ComparisonProvider = new DefaultComparisonProvider(FilterProvider);
				IdentificationProvider = new DefaultIdentificationProvider();
			}
		}

		private ResultManifest LoadResultManifestFromSources(IObjectReader leftReader, IObjectReader rightReader)
		{
			return LoadResultManifestFromSources(leftReader.ReadObjects, rightReader.ReadObjects);
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
			Justification = "Any error needs to be passed out because exception types" +
				" are not known because the comparison provider sets are composed.")]
		private ResultManifest LoadResultManifestFromSources(Func<ICarbonObjectRoot> leftLoader, Func<ICarbonObjectRoot> rightLoader)
		{
			StatusUpdated.Raise(this, new StatusMessageEventArgs(new StatusMessage(StatusMessageType.Progress, Strings.MainViewModel_Loading_comparison_sources___)));
			CurrentPage = ProcessPage.LoadingContainers;

			// Start parallel load for the right hand side.
			_rightRoot = null;
			Exception rightLoadException = null;
			// The right side loads on its own thread while the left loads on this one; its
			// exception is captured in rightLoadException and rethrown only after Join.
			var rightHandSideLoader = new Thread(delegate()
			                                     {
			                                     	try
			                                     	{
			                                     		// The whole body runs inside try so RightLoading
			                                     		// always returns to false, even when the loader
			                                     		// throws.
			                                     		RightLoading = true;
			                                     		RightRoot = rightLoader();
			                                     		RaisePropertyChanged("RightRootTitle");
			                                     		StatusUpdated.Raise(this, new StatusMessageEventArgs(new StatusMessage(StatusMessageType.Information, Strings.MainViewModel_Loading_of_right_hand_side_complete_)));
			                                     	}
			                                     	catch (Exception exception)
			                                     	{
			                                     		rightLoadException = exception;
			                                     	}
			                                     	finally
			                                     	{
			                                     		RightLoading = false;
			                                     	}
			                                     });
			rightHandSideLoader.Start();

			// Load the left hand side syncronously.
			LeftLoading = true;
			try
			{
				// A left failure throws straight away without joining the right loader; that
				// thread still runs to completion on its own.
				LeftRoot = leftLoader();
			}
			catch (Exception exception)
			{
				throw new CrawlerException(Strings.MainViewModel_Error_while_loading_left_hand_side_for_comparison, exception);
			}
			StatusUpdated.Raise(this, new StatusMessageEventArgs(new StatusMessage(StatusMessageType.Information, Strings.MainViewModel_Loading_of_left_hand_side_complete_)));
			LeftLoading = false;

			// Join the right hand side load.
			rightHandSideLoader.Join();
			if (rightLoadException != null)
			{
				// Both load errors are wrapped in CrawlerException so RunProcessInternal reports
				// them through ErrorEncountered with the side named.
				throw new CrawlerException(Strings.MainViewModel_Error_while_loading_right_hand_side_for_comparison, rightLoadException);
			}

			// Compose the result manifest object and return.
			return new ResultManifest(Manifest, LeftRoot, RightRoot, LeftSelector, RightSelector);
		}

		private void OnDocumentGenerationComplete(IActivity activity, ChildContentStates visibilityMask, ComparisonDocumentRequest request)
		{
			// Activity completion may come from another thread; the mask restore and any dialogs
			// run through Dispatcher on the UI thread.
			Dispatcher.BeginInvoke(
				delegate()
					{
						// Clean up by restoring the new visibility mask.
						GeneratingDocumentation = false;
						// Restores the mask captured in HandleGenerateDocument, which had been
						// widened to all differing content for the document.
						RootComparisonPair.VisibilityMask = visibilityMask;

						// If there was no error and automatic opening is enabled, then open the output(s).
						// (Automatically opening the output is the "next logical thing to do").
						if (AutoOpenDocumentation && (activity.RootMessageNode.MessageType == StatusMessageType.Information ||
							activity.RootMessageNode.MessageType == StatusMessageType.Warning))
						{
							// One output is opened directly; with several the user picks from a
							// completion dialog.
							if (request.Outputs.Count == 1)
							{
								ProcessStartHelper.StartProcess(request.Outputs.First().ExecutableOutput, DialogProvider);
							}
							else
							{
								// There was more than one document request, so send the user to a very simple "what do you want
								// to do now?" selector.
								var viewResult = DialogProvider.ApplyOwner(new DocumentationGenerationCompleteDialog(Guid.NewGuid(), request.Outputs));
								viewResult.ShowDialog();
							}
						}
					});
		}

		private void RefreshInPlace()
		{
			_resultManifestCreator = () => new ResultManifest(Manifest, LeftRoot, RightRoot, LeftSelector, RightSelector);
			CurrentPage = ProcessPage.LoadingContainers;
			RunProcessThreaded();
		}

		private void RunProcess()
		{
			// The original creator reloads both sources, dropping any side change or starting
			// point set since construction.
			_resultManifestCreator = _originalResultManifestCreator;
			RunProcessThreaded();
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Any error needs to be passed out because exception types are not known because the comparison provider sets are composed.")]
		private void RunProcessInternal()
		{
			try
			{
				// Every command funnels here on the worker thread; _resultManifestCreator decides
				// whether sources are reloaded (original creator) or the already loaded roots are
				// reused (refresh, filter, side change).
				_resultManifest = _resultManifestCreator();
				StatusUpdated.Raise(this, new StatusMessageEventArgs(new StatusMessage(StatusMessageType.Progress, Strings.MainViewModel_Comparing_sources___)));
				CurrentPage = ProcessPage.ComparingContainers;

				// The default identification provider needs no index, so the selected subtrees are
				// compared in place; any other provider gets retargeted copies that are indexed
				// before comparing.
				if (IdentificationProvider is DefaultIdentificationProvider)
				{
					// In the default case, no indexing pre-pass is required, so skip this operation.
					ICarbonObject left = GetSelectedRoot(_resultManifest.LeftRoot, LeftSelector) ?? _resultManifest.LeftRoot;
					ICarbonObject right = GetSelectedRoot(_resultManifest.RightRoot, RightSelector) ?? _resultManifest.RightRoot;
					var comparer = new Comparer(left, right, ComparisonProvider, null);
					RootComparisonPair = comparer.Compare();
				}
				else
				{
					// RetargetSelectedRoot hands back a converted copy of a subtree, so the
					// IndexChildObjects calls below run on that copy; only when the selector
					// resolves to a root that already is an ICarbonObjectRoot is the same instance
					// indexed.
					ICarbonObjectRoot left = RetargetSelectedRoot(_resultManifest.LeftRoot, LeftSelector) ?? _resultManifest.LeftRoot;
					ICarbonObjectRoot right = RetargetSelectedRoot(_resultManifest.RightRoot, RightSelector) ?? _resultManifest.RightRoot;
					left.IndexChildObjects(IdentificationProvider);
					right.IndexChildObjects(IdentificationProvider);
					var comparer = new Comparer(left, right, ComparisonProvider, IdentificationProvider);
					RootComparisonPair = comparer.Compare();
				}
				// SetContentFilter only rebuilds Root when the new pair's mask differs from the
				// current toggles; a fresh pair whose mask already matches leaves Root as it was.
				SetContentFilter();
				StatusUpdated.Raise(this, new StatusMessageEventArgs(new StatusMessage(StatusMessageType.Information, Strings.MainViewModel_Comparison_complete_)));
				CurrentPage = ProcessPage.ShowingResults;
			}
			catch (Exception exception)
			{
				StatusUpdated.Raise(this, new StatusMessageEventArgs(new StatusMessage(StatusMessageType.Error, Strings.MainViewModel_Comparison_failed_)));
				ErrorEncountered.Raise(this, new ErrorEventArgs(exception));
			}
			finally
			{
				// IsBusy is cleared on every path so commands re-enable even after a failure; its
				// setter raises CanExecuteChanged from this worker thread.
				IsBusy = false;
				_worker = null;
			}
		}

		private void RunProcessThreaded()
		{
			// Only one comparison runs at a time; a request made while busy is dropped, not
			// queued, but callers such as ChangeLeftTo have already replaced
			// _resultManifestCreator and the page by then.
			if (IsBusy) return;
			IsBusy = true;
			_worker = new Thread(RunProcessInternal) { Name = "Carbon Comparison Thread" };
			_worker.Start();
		}

		private void RunUpdateFilter()
		{
			// Same single-worker guard as RunProcessThreaded; here the creator is replaced only
			// after the guard passes, so a dropped filter request leaves the pending creator
			// alone.
			if (IsBusy) return;
			IsBusy = true;
			// Filtering reuses the loaded roots and current selectors, so no source is read again.
			_resultManifestCreator = () => new ResultManifest(Manifest, LeftRoot, RightRoot, LeftSelector, RightSelector);
			_worker = new Thread(RunProcessInternal) { Name = "Carbon Comparison Thread" };
			_worker.Start();
		}

		private void SetContentFilter()
		{
			if (RootComparisonPair != null)
			{
				// Each toggle adds one ChildContentStates flag; with all four off the mask is
				// zero.
				var currentMask = (ChildContentStates)((_showEqualObjects ? (int)ChildContentStates.Equal : 0) |
					(_showNotEqualObjects ? (int)ChildContentStates.NotEqual : 0) |
					(_showLeftOnlyObjects ? (int)ChildContentStates.LeftOnly : 0) |
					(_showRightOnlyObjects ? (int)ChildContentStates.RightOnly : 0));
				if (RootComparisonPair.VisibilityMask != currentMask)
				{
					RootComparisonPair.VisibilityMask = currentMask;
					// A new collection is assigned rather than changing the old one, so "Root" is
					// raised by hand for the view to rebind.
					Root = new ObservableCollection<ICarbonObjectWrapper>
						{
							Compose(RootComparisonPair)
						};
					RaisePropertyChanged("Root");
				}
			}
		}

		#endregion
	}
}
