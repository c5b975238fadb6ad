using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GalaSoft.MvvmLight.Threading;
using Telerik.Windows.Controls;
using GarbeNix.Common;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Events;
using GarbeNix.Common.FileTypes;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Sql.Messages;
using GarbeNix.UI.Sql.Properties;

namespace GarbeNix.UI.Sql.ViewModels
{
    /// <summary>
    /// The view model for the <see cref="SelectSsisPackagesViewModel"/>.
    /// </summary>
    /// <seealso cref="AlsavioViewModelBase" />
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "TODO: Refactor")]
    // ReSharper disable once CSharpWarnings::CS1591
    public class SelectSsisPackagesViewModel : AlsavioViewModelBase
    {
        /// <summary>
        /// The <see cref="BrowseItemContent"/> property name.
        /// </summary>
        public const string BrowseItemContentPropertyName = "BrowseItemContent";

        /// <summary>
        /// The <see cref="FilePath"/> property name.
        /// </summary>
        public const string FilePathPropertyName = "FilePath";

        /// <summary>
        /// The <see cref="FileSystemObjects"/> property name.
        /// </summary>
        public const string FileSystemObjectsPropertyName = "FileSystemObjects";

        /// <summary>
        /// The <see cref="IsBusy"/> property name.
        /// </summary>
        public const string IsBusyPropertyName = "IsBusy";

        /// <summary>
        /// The <see cref="IsHierarchicalSelectionAllowed"/> property name.
        /// </summary>
        public const string IsHierarchicalSelectionAllowedPropertyName = "IsHierarchicalSelectionAllowed";

        /// <summary>
        /// The <see cref="IsItemsSelectable"/> property name.
        /// </summary>
        public const string IsItemsSelectablePropertyName = "IsItemsSelectable";

        /// <summary>
        /// The <see cref="IsRootItemNeeded"/> property name.
        /// </summary>
        public const string IsRootItemNeededPropertyName = "IsRootItemNeeded";

        /// <summary>
        /// The <see cref="IsSqlServerVersionNeeded"/> property name.
        /// </summary>
        public const string IsSqlServerVersionNeededPropertyName = "IsSqlServerVersionNeeded";

        /// <summary>
        /// The <see cref="PackageLocations"/> property name.
        /// </summary>
        public const string PackageLocationsPropertyName = "PackageLocations";

        /// <summary>
        /// The <see cref="SelectedItems"/> property name.
        /// </summary>
        public const string SelectedItemsPropertyName = "SelectedItems";

        /// <summary>
        /// The <see cref="SelectedPackageLocation"/> property name.
        /// </summary>
        public const string SelectedPackageLocationPropertyName = "SelectedPackageLocation";

        /// <summary>
        /// The <see cref="SelectedRootItemName"/> property name.
        /// </summary>
        public const string SelectedRootItemNamePropertyName = "SelectedRootItemName";

        /// <summary>
        /// The <see cref="SelectedSsisVersion"/> property name.
        /// </summary>
        public const string SelectedSsisVersionPropertyName = "SelectedSsisVersion";

        /// <summary>
        /// The selection channel Id to set for coordinating selections with multiple ViewModels.
        /// </summary>
        public const string SelectionChannelId = "SelectionChannelId";

        /// <summary>
        /// The <see cref="SqlVersion"/> property name.
        /// </summary>
        public const string SqlVersionPropertyName = "SqlVersion";

        /// <summary>
        /// The <see cref="SsisVersions"/> property name.
        /// </summary>
        public const string SsisVersionsPropertyName = "SsisVersions";

        /// <summary>
        /// Stores the string value for the 'BrowseItem' button click descriptive text, which will change
        /// based upon what type of import is occurring.
        /// </summary>
        private string _browseItemContent;


        /// <summary>
        /// Full path to the selected item.
        /// </summary>
        private string _filePath;


        /// <summary>
        /// Children that will fill the root's children.
        /// </summary>
        private ObservableCollection<FileSystemObject> _fileSystemObjects;


        /// <summary>
        /// Local storage of permitted file types.
        /// </summary>
        private IList<FileType> _fileTypes;


        /// <summary>
        /// The property backing for the <see cref="IsBusy"/> property.
        /// </summary>
        private bool _isBusy;

        /// <summary>
        /// The property backing for the <see cref="IsHierarchicalSelectionAllowed"/> property.
        /// </summary>
        private bool _isHierarchicalSelectionAllowed;

        /// <summary>
        /// The property backing for the <see cref="IsItemsSelectable"/> property.
        /// </summary>
        private bool _isItemsSelectable;

        /// <summary>
        /// Whether or not to add a root item node.
        /// </summary>
        private bool _isRootItemNeeded;


        /// <summary>
        /// Whether or not to show the SQL version option
        /// </summary>
        private bool _isSqlServerVersionNeeded;


        /// <summary>
        /// Wheter or not the SSIS Catalog wrapper is available.
        /// </summary>
        private bool _isSsisCatalogWrapperAvailable;


        /// <summary>
        /// Wheter or not the SSIS Project wrapper is available.
        /// </summary>
        private bool _isSsisProjectWrapperAvailable;


        /// <summary>
        /// Holds the most recently selected SSIS Package Store instance message
        /// </summary>
        private SelectSsisPackageStorePostedMessage _lasSelectedSsisPackageStoreMessage;


        /// <summary>
        /// Holds the most recently selected SQL Server instance message
        /// </summary>
        private SelectSqlServerPostedMessage _lastSelectedSqlServerMessage;


        /// <summary>
        /// Holds the most recently selected SSIS Catalog message
        /// </summary>
        private SelectSsisPackageCatalogPostedMessage _lastSelectedSsisCatalogMessage;


        /// <summary>
        /// Collection of valid pacakage locations.
        /// </summary>
        private IEnumerable<PackageLocation> _packageLocations;


        /// <summary>
        /// Stores the root <see cref="FileSystemObject" />.
        /// </summary>
        private FileSystemObject _rootFileSystemObject;


        /// <summary>
        /// Collection of the items selected in the tree.
        /// </summary>
        private ObservableCollection<FileSystemObject> _selectedItems;


        /// <summary>
        /// Backing store for the <see cref="SelectedPackageLocation" /> property.
        /// </summary>
        private PackageLocation _selectedPackageLocation;


        /// <summary>
        /// Stores the string value for the choose root item option.
        /// </summary>
        private string _selectedRootItemName;


        /// <summary>
        /// Backing store for the <see cref="SelectedSsisVersion" /> property.
        /// </summary>
        private SqlServerVersion _selectedSsisVersion;


        /// <summary>
        /// Backing store for the SQL Server version property.
        /// </summary>
        private SqlServerVersion _sqlVersion;


        /// <summary>
        /// Backing store for the <see cref="SsisVersions" /> property.
        /// </summary>
        private IEnumerable<SqlServerVersion> _ssisVersions;


        /// <summary>
        /// Initialize a new instance of the <see cref="SelectSsisPackagesViewModel" /> class.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Not really one - this should be simplified")]
        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors", Justification = "Reviewed")]
        public SelectSsisPackagesViewModel()
        {
            // Both events start with an empty handler so they can be raised without a null check.
            // Cleanup sets them to null again, so raising either one after Cleanup throws.
            ErrorEncountered = delegate
            { };

            StatusUpdated = delegate
            { };

            _fileSystemObjects = new ObservableCollection<FileSystemObject>();
            // Only enum members whose numeric value is 2005 or higher are offered, sorted
            // ascending. LastOrDefault therefore picks the highest one as the default
            // SelectedSsisVersion. If no member reaches 2005, the list is empty and the default is
            // the enum's zero value.
            _ssisVersions = Enum.GetValues(typeof(SqlServerVersion)).OfType<SqlServerVersion>().Where(x => (int) x >= 2005).ToList().OrderBy(x => (int) x);
            SelectedItems = new ObservableCollection<FileSystemObject>();
            SelectedSsisVersion = _ssisVersions.LastOrDefault();

            LoadFileSystemObjects = new RelayCommand<FileSystemObject>(x => LoadFileSystemObjectsByLocation(SelectedPackageLocation, x, _fileTypes));

            BrowseForItemCommand = new RelayCommand(BrowseForItem);

            LoadedCommand = new RelayCommand(() => Messenger.Default.Send(new SelectSsisPackagesModulePresentedMessage(this, InstanceId)));
            RefreshSelectedItem = new RelayCommand(() => LoadFileSystemObjectsByLocation(SelectedPackageLocation, _rootFileSystemObject, _fileTypes));
            RemoveItemToSelectedItemsCollectionCommand = new RelayCommand<FileSystemObject>(OnRemoveItemFromSelectedItemsCollection, x => !IsBusy);
            SelectionChanged = new RelayCommand<EventArgs>(ReconcileAndNotifyChangedSelection);
            UnloadedCommand = new RelayCommand(Cleanup);

            // The view model listens to its own PropertyChanged. A change of
            // SelectedPackageLocation is what clears the tree and reconfigures the browse options;
            // see OnPropertyChanged.
            PropertyChanged += OnPropertyChanged;
            _fileSystemObjects.CollectionChanged += FileSystemObjectsOnCollectionChanged;

            // Every registration uses InstanceId as its token, so only messages sent with the same
            // token reach this instance. This one uses the overload without the derived-types
            // flag. The other four pass false, so subclasses of those message types are not
            // delivered.
            Messenger.Default.Register<PackageLocationsPostedMessage>(this, InstanceId, OnPackageLocationsChanged);
            Messenger.Default.Register<SelectFilesPostedMessage>(this, InstanceId, false, OnLocalFileSystemFilesSelected);
            Messenger.Default.Register<SelectSqlServerPostedMessage>(this, InstanceId, false, OnSqlServerInstanceSelected);
            Messenger.Default.Register<SelectSsisPackageCatalogPostedMessage>(this, InstanceId, false, OnSsisCatalogSelected);
            Messenger.Default.Register<SelectSsisPackageStorePostedMessage>(this, InstanceId, false, OnSsisPackageStoreSelected);
        }

        /// <summary>
        /// Occurs when an error is encountered.
        /// </summary>
        public event EventHandler<ErrorEventArgs> ErrorEncountered;

        /// <summary>
        /// Occurs when status messages are generated.
        /// </summary>
        public event EventHandler<StatusMessageEventArgs> StatusUpdated;

        /// <summary>
        /// Gets the browse for item command.
        /// </summary>
        /// <remarks>
        /// Property can be used as a binding source or instance where a command must be provided.
        /// </remarks>
        public RelayCommand BrowseForItemCommand { get; private set; }

        /// <summary>
        /// Gets or sets the text for the button in the view that will act as the user request to open a
        /// file.
        /// </summary>
        public string BrowseItemContent
        {
            get
            {
                return _browseItemContent;
            }
            set
            {
                if (_browseItemContent == value)
                {
                    return;
                }

                string oldValue = _browseItemContent;
                _browseItemContent = value;

                RaisePropertyChanged(BrowseItemContentPropertyName, oldValue, value, false);
            }
        }

        /// <summary>
        /// Gets or sets the full path to the file.
        /// </summary>
        public string FilePath
        {
            get
            {
                return _filePath;
            }
            set
            {
                if (_filePath == value)
                {
                    return;
                }

                string oldValue = _filePath;
                _filePath = value;

                RaisePropertyChanged(FilePathPropertyName, oldValue, value, false);
            }
        }

        /// <summary>
        /// Gets or sets the children be loaded into the <see cref="RadTreeView" />.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Existing interface")]
        public ObservableCollection<FileSystemObject> FileSystemObjects
        {
            get
            {
                return _fileSystemObjects;
            }
            set
            {
                if (ReferenceEquals(_fileSystemObjects, value))
                {
                    return;
                }

                _fileSystemObjects = value;
                RaisePropertyChanged(FileSystemObjectsPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the view model is busy or idle.
        /// </summary>
        public bool IsBusy
        {
            get
            {
                return _isBusy;
            }
            set
            {
                if (_isBusy == value)
                {
                    return;
                }

                bool oldValue = _isBusy;
                _isBusy = value;
                RaisePropertyChanged(IsBusyPropertyName, oldValue, value, false);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether hierarchical selection is allowed, meaning that
        /// folders may be selected.
        /// </summary>
        public bool IsHierarchicalSelectionAllowed
        {
            get
            {
                return _isHierarchicalSelectionAllowed;
            }
            set
            {
                if (_isHierarchicalSelectionAllowed == value)
                {
                    return;
                }

                _isHierarchicalSelectionAllowed = value;
                RaisePropertyChanged(IsHierarchicalSelectionAllowedPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether any items can be selected in the tree or listing.
        /// </summary>
        /// <value>
        /// <c>true</c> if items can be selected in the tree or listing; otherwise, <c>false</c>.
        /// </value>
        public bool IsItemsSelectable
        {
            get
            {
                return _isItemsSelectable;
            }
            set
            {
                if (_isItemsSelectable == value)
                {
                    return;
                }

                _isItemsSelectable = value;
                RaisePropertyChanged(IsItemsSelectablePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether a root item needs to be added to the <see cref="FileSystemObjects" />.
        /// </summary>
        public bool IsRootItemNeeded
        {
            get
            {
                return _isRootItemNeeded;
            }
            set
            {
                if (_isRootItemNeeded == value)
                {
                    return;
                }

                bool oldValue = _isRootItemNeeded;
                _isRootItemNeeded = value;
                RaisePropertyChanged(IsRootItemNeededPropertyName, oldValue, value, false);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the we need to retrieve the SQL Version..
        /// </summary>
        public bool IsSqlServerVersionNeeded
        {
            get
            {
                return _isSqlServerVersionNeeded;
            }
            set
            {
                if (_isSqlServerVersionNeeded == value)
                {
                    return;
                }

                bool oldValue = _isSqlServerVersionNeeded;
                _isSqlServerVersionNeeded = value;

                RaisePropertyChanged(IsSqlServerVersionNeededPropertyName, oldValue, value, false);
            }
        }

        /// <summary>
        /// Gets a value indicating whether [is SSIS catalog wrapper available].
        /// </summary>
        /// <value>
        /// <c>true</c> if [is SSIS catalog wrapper available]; otherwise, <c>false</c>.
        /// </value>
        public bool IsSsisCatalogWrapperAvailable
        {
            get
            {
                return _isSsisCatalogWrapperAvailable;
            }
            private set
            {
                if (_isSsisCatalogWrapperAvailable == value)
                {
                    return;
                }

                _isSsisCatalogWrapperAvailable = value;
                RaisePropertyChanged("IsSsisCatalogWrapperAvailable");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [is SSIS project wrapper available].
        /// </summary>
        /// <value>
        /// <c>true</c> if [is SSIS project wrapper available]; otherwise, <c>false</c>.
        /// </value>
        public bool IsSsisProjectWrapperAvailable
        {
            get
            {
                return _isSsisProjectWrapperAvailable;
            }
            set
            {
                if (_isSsisProjectWrapperAvailable == value)
                {
                    return;
                }

                _isSsisProjectWrapperAvailable = value;
                RaisePropertyChanged("IsSsisProjectWrapperAvailable");
            }
        }

        /// <summary>
        /// Gets the loaded command.
        /// </summary>
        /// <remarks>
        /// Property can be used as a binding source or instance where a command must be provided.
        /// </remarks>
        public RelayCommand LoadedCommand { get; private set; }

        /// <summary>
        /// Gets the load file system objects command, which accepts an <see cref="FileSystemObject"/> to load.
        /// </summary>
        /// <value>
        /// The load file system objects.
        /// </value>
        /// <remarks>
        /// Property can be used as a binding source or instance where a command must be provided.
        /// </remarks>
        public RelayCommand<FileSystemObject> LoadFileSystemObjects { get; private set; }

        /// <summary>
        /// Gets or sets the collection of <see cref="PackageLocation"/>s.
        /// </summary>
        /// <value>
        /// The package locations.
        /// </value>
        public IEnumerable<PackageLocation> PackageLocations
        {
            get
            {
                return _packageLocations;
            }
            set
            {
                if (ReferenceEquals(_packageLocations, value))
                {
                    return;
                }

                IEnumerable<PackageLocation> oldValue = _packageLocations;
                _packageLocations = value;

                RaisePropertyChanged(PackageLocationsPropertyName, oldValue, value, false);
            }
        }

        /// <summary>
        /// Gets the refresh selected item command.
        /// </summary>
        /// <value>
        /// The refresh selected item.
        /// </value>
        /// <remarks>
        /// Property can be used as a binding source or instance where a command must be provided.
        /// </remarks>
        public RelayCommand RefreshSelectedItem { get; private set; }

        /// <summary>
        /// Gets the remove item to selected items command.
        /// </summary>
        /// <value>
        /// The remove item to selected items.
        /// </value>
        public RelayCommand<FileSystemObject> RemoveItemToSelectedItemsCollectionCommand { get; private set; }

        /// <summary>
        /// Gets or sets the collection of items that were selected.
        /// </summary>
        /// <value>
        /// The selected items.
        /// </value>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Existing interface")]
        public ObservableCollection<FileSystemObject> SelectedItems
        {
            get
            {
                return _selectedItems;
            }
            set
            {
                if (ReferenceEquals(_selectedItems, value))
                {
                    return;
                }

                _selectedItems = value;
                RaisePropertyChanged(SelectedItemsPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the selected package location.
        /// </summary>
        /// <value>
        /// The type of the package location.
        /// </value>
        public PackageLocation SelectedPackageLocation
        {
            get
            {
                return _selectedPackageLocation;
            }

            set
            {
                if (_selectedPackageLocation == value)
                {
                    return;
                }

                PackageLocation oldValue = _selectedPackageLocation;
                _selectedPackageLocation = value;

                // The last argument is true, so unlike the other setters this one also broadcasts
                // a PropertyChangedMessage through the Messenger.
                RaisePropertyChanged(SelectedPackageLocationPropertyName, oldValue, value, true);
            }
        }

        /// <summary>
        /// Gets or sets the selected root item name.
        /// </summary>
        /// <value>
        /// The selected root item with a <see cref="string"/> value.
        /// </value>
        public string SelectedRootItemName
        {
            get
            {
                return _selectedRootItemName;
            }
            set
            {
                if (_selectedRootItemName == value)
                {
                    return;
                }

                string oldValue = _selectedRootItemName;
                _selectedRootItemName = value;
                RaisePropertyChanged(SelectedRootItemNamePropertyName, oldValue, value, false);
            }
        }

        /// <summary>
        /// Gets or sets the selected SSIS version.
        /// </summary>
        /// <value>
        /// The selected SSIS version.
        /// </value>
        public SqlServerVersion SelectedSsisVersion
        {
            get
            {
                return _selectedSsisVersion;
            }

            set
            {
                if (_selectedSsisVersion == value)
                {
                    return;
                }

                SqlServerVersion oldValue = _selectedSsisVersion;
                _selectedSsisVersion = value;
                RaisePropertyChanged(SelectedSsisVersionPropertyName, oldValue, value, false);
            }
        }

        /// <summary>
        /// Gets the selection changed command.
        /// </summary>
        /// <value>
        /// The selection changed command.
        /// </value>
        /// <remarks>
        /// Property can be used as a binding source or instance where a command must be provided.
        /// </remarks>
        public RelayCommand<EventArgs> SelectionChanged { get; private set; }

        /// <summary>
        /// Gets or sets the SQL version, meaning the supported SSIS version based on supported SQL Server version.
        /// </summary>
        /// <value>
        /// The SQL version.
        /// </value>
        public SqlServerVersion SqlVersion
        {
            get
            {
                return _sqlVersion;
            }
            set
            {
                if (_sqlVersion == value)
                {
                    return;
                }

                SqlServerVersion oldValue = _sqlVersion;
                _sqlVersion = value;

                RaisePropertyChanged(SqlVersionPropertyName, oldValue, value, false);
            }
        }

        /// <summary>
        /// Gets or sets the SSIS versions.
        /// </summary>
        /// <value>
        /// The SSIS versions.
        /// </value>
        public IEnumerable<SqlServerVersion> SsisVersions
        {
            get
            {
                return _ssisVersions;
            }
            set
            {
                if (ReferenceEquals(_ssisVersions, value))
                {
                    return;
                }

                IEnumerable<SqlServerVersion> oldValue = _ssisVersions;
                _ssisVersions = value;

                RaisePropertyChanged(SsisVersionsPropertyName, oldValue, value, false);
            }
        }

        /// <summary>
        /// Gets the unloaded command.
        /// </summary>
        /// <remarks>
        /// Property can be used as a binding source or instance where a command must be provided.
        /// </remarks>
        public RelayCommand UnloadedCommand { get; private set; }

        /// <summary>
        /// Determines whether or not the specified item is selectable.
        /// </summary>
        /// <param name="fileSystemValue">The file system value.</param>
        /// <returns>
        ///   <c>true</c> if the specified file system value is selectable; otherwise, <c>false</c>.
        /// </returns>
        public static bool IsItemSelectable(object fileSystemValue)
        {
            var fileSystemObject = fileSystemValue as FileSystemObject;

            return fileSystemObject != null && fileSystemObject.IsSelectable;
        }

        /// <summary>
        /// Cleans up the object allowing for reset.
        /// </summary>
        /// <remarks>
        /// Where possible, remove assignments that will keep the CLR from freeing resources.
        /// </remarks>
        public override void Cleanup()
        {
            base.Cleanup();
            PropertyChanged -= OnPropertyChanged;
            ErrorEncountered = null;
            StatusUpdated = null;
            Messenger.Default.Unregister<PropertyChangedMessage<IEnumerable<PackageLocation>>>(this, InstanceId);
            Messenger.Default.Unregister<SelectFilesPostedMessage>(this, InstanceId);
            Messenger.Default.Unregister<SelectSqlServerPostedMessage>(this, InstanceId);
            Messenger.Default.Unregister<SelectSsisPackageStorePostedMessage>(this, InstanceId);
            BrowseForItemCommand = null;
            LoadedCommand = null;
            LoadFileSystemObjects = null;
            RefreshSelectedItem = null;
            SelectionChanged = null;
            IsCleared = true;
        }

        /// <summary>
        /// Loads the children of the parent indicated into the <see cref="FileSystemObjects" /> collection,
        /// whether it is the root item or an item with children.  Only integration services objects will be
        /// loaded {<see cref="FileSystemObjectType" />.SsisProject,  <see cref="FileSystemObjectType" />.SsisSolution,
        /// <see cref="FileSystemObjectType" />.File, <see cref="FileSystemObjectType" />.Solution, and
        /// <see cref="FileSystemObjectType" />.Package}.
        /// </summary>
        /// <param name="parentFileSystemObject">
        /// The parent file system object with any existent children.
        /// </param>
        /// <param name="fileTypes">
        /// The file types to filter results on.
        /// </param>
        /// <returns>
        /// <c>true</c> if loading the children succeeded; otherwise <c>false</c>.
        /// </returns>
        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "No justification, simplify this")]
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "fileTypes", Justification = "TODO: Refactor")]
        public bool LoadSsisCompiledProjectFileSystemObjects(FileSystemObject parentFileSystemObject, IEnumerable<FileType> fileTypes)
        {
            // Exit if needed.
            if (parentFileSystemObject == null || !SsisProjectWrapperDetector.SsisProjectWrappers.Any(x => x.IsSupported))
            {
                return false;
            }

            // Set busy, add the parent (if needed), and possibly reset the children.
            IsBusy = true;

            // The parent becomes the single top-level node only when the tree is empty. Later
            // calls add children under it instead.
            if (_fileSystemObjects.Count < 1)
            {
                _fileSystemObjects.Add(parentFileSystemObject);
            }

            // Do not load children again if already instantiated.  Cached.
            if (parentFileSystemObject.Children.Count > 0)
            {
                IsBusy = false;
                return true;
            }

            // The scheduler is captured on the calling thread, so this method has to be called
            // from the UI thread. With no current synchronization context,
            // FromCurrentSynchronizationContext throws InvalidOperationException. All tree and
            // property updates below run through this scheduler.
            TaskScheduler uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();

            // Have to get all the wrappers and try one after another because.
            // we don't know which wrapper works.
            Task<IEnumerable<FileSystemObject>>.Factory.StartNew(() =>
            {
                // Supported wrappers are tried from the highest SqlServerVersion down. The first
                // one that returns at least one item wins, and a null result counts as empty.
                // Example: with 2016 and 2012 wrappers supported, the 2012 wrapper is only asked
                // when the 2016 wrapper yields nothing.
                foreach (ISsisProjectWrapper wrapper in SsisProjectWrapperDetector.SsisProjectWrappers.Where(x => x.IsSupported).OrderByDescending(x => x.SqlServerVersion))
                {
                    var result = wrapper.LoadPackagesFromCompiledSsisProject(parentFileSystemObject.FullPath, parentFileSystemObject.Password) ?? Enumerable.Empty<FileSystemObject>();
                    var list = result.ToList();

                    if (list.Any())
                    {
                        return list;
                    }
                }

                return Enumerable.Empty<FileSystemObject>();
            })
                       .ContinueWith(task =>
                       {
                           // Reading task.Result on a faulted task throws AggregateException. Only
                           // its first inner exception is reported, and the finally block clears
                           // IsBusy in every case.
                           try
                           {
                               // Exit if needed.
                               if (task.Result == null)
                               {
                                   return false;
                               }

                               // The result is materialised once, so the checks below do not
                               // enumerate it again.
                               var enumerable = task.Result as List<FileSystemObject> ?? task.Result.ToList();

                               // An empty result under a File node clears HasChildren so that the
                               // tree stops showing it as expandable.
                               if (!enumerable.Any() && parentFileSystemObject.SsisLocationType == FileSystemObjectType.File)
                               {
                                   // Workaround for pseudo directories with no files will not expand properly
                                   parentFileSystemObject.HasChildren = false;
                               }

                               // Items whose FullPath already appears among the children, compared
                               // case-insensitively, are dropped, so a repeated load adds no
                               // duplicates. Example: "C:\A.dtsx" and "c:\a.dtsx" count as the
                               // same item.
                               List<FileSystemObject> actualResult = enumerable.Where(x => parentFileSystemObject.Children.All(child => string.Compare(child.FullPath, x.FullPath, StringComparison.OrdinalIgnoreCase) != 0)).ToList();
                               AssignAllDescendantsIsSelectable(SelectedPackageLocation, actualResult);
                               actualResult.ForEach(parentFileSystemObject.Children.Add);

                               Messenger.Default.Send(new FileSystemObjectsLoadedMessage(actualResult), InstanceId);

                               BroadcastPackageLocationChanged(parentFileSystemObject);

                               return true;
                           }
                           catch (AggregateException ex)
                           {
                               Exception exction = ex.InnerExceptions.First();
                               OnErrorEncountered(exction);

                               return false;
                           }
                           finally
                           {
                               IsBusy = false;
                           }
                       }, uiScheduler);

            // The return value means the load was started, not that it finished. Failures are
            // reported later through ErrorEncountered.
            return true;
        }

        /// <summary>
        /// Adds the filtered file system objects to a given list.
        /// </summary>
        /// <param name="rawCollection">
        /// The raw collection.
        /// </param>
        /// <param name="excludeLocationTypes">
        /// The file system object types to exclude.
        /// </param>
        /// <param name="filteredCollection">
        /// The filtered collection.
        /// </param>
        private static void AddFilteredFileSystemObjectsToList(IList<FileSystemObject> rawCollection, ISet<FileSystemObjectType> excludeLocationTypes, ICollection<FileSystemObject> filteredCollection)
        {
            // Items whose type is not excluded are copied as they are, together with their own
            // children. For an excluded item, its children are searched recursively and promoted
            // in its place. An excluded item without children adds nothing.
            for (var i = 0; i < rawCollection.Count; i++)
            {
                FileSystemObject item = rawCollection[i];

                if (!excludeLocationTypes.Contains(item.SsisLocationType))
                {
                    filteredCollection.Add(item);
                    continue;
                }

                // Recursively go through each file system object that has children.
                if (item.Children.Any())
                {
                    AddFilteredFileSystemObjectsToList(item.Children, excludeLocationTypes, filteredCollection);
                }
            }
        }

        /// <summary>
        /// Assigns the is selectable property for all of descendants.
        /// </summary>
        /// <param name="packageLocation">
        /// The package location.
        /// </param>
        /// <param name="fileSystemObjects">
        /// The file system objects to filter from.
        /// </param>
        /// <exception cref="System.ArgumentNullException"><paramref name="fileSystemObjects"/> was <c>null</c></exception>
        private void AssignAllDescendantsIsSelectable(PackageLocation packageLocation, IEnumerable<FileSystemObject> fileSystemObjects)
        {
            if (fileSystemObjects == null)
            {
                throw new ArgumentNullException("fileSystemObjects");
            }

            // Selectability is set on every node at every depth for the given location. The
            // recursion skips null or empty child lists.
            foreach (var fileSystemObject in fileSystemObjects)
            {
                fileSystemObject.IsSelectable = IsObjectSelectable(packageLocation, fileSystemObject);

                if (fileSystemObject.Children != null && fileSystemObject.Children.Any())
                {
                    AssignAllDescendantsIsSelectable(packageLocation, fileSystemObject.Children);
                }
            }
        }

        /// <summary>
        /// Broadcasts a <see cref="PackageLocationChangedMessage" /> for use in other coordinated ViewModels.
        /// </summary>
        /// <param name="fileSystemObject">
        /// The file system object.
        /// </param>
        private void BroadcastPackageLocationChanged(FileSystemObject fileSystemObject)
        {
            Messenger.Default.Send(new PackageLocationChangedMessage(SelectedPackageLocation, fileSystemObject), InstanceId);
        }

        /// <summary>
        /// Browse for an item.
        /// </summary>
        private void BrowseForItem()
        {
            List<FileType> fileTypes;

            // Only File, SsisSolution and CompiledProject get a file type. Every other
            // location leaves the list null and goes through the second switch without a file
            // dialog.
            switch (SelectedPackageLocation)
            {
                case PackageLocation.File:
                    fileTypes = new List<FileType>()
                    {
                        CommonFileTypes.SsisProjectFileType
                    };
                    break;
                case PackageLocation.SsisSolution:
                    fileTypes = new List<FileType>()
                    {
                        CommonFileTypes.VisualStudioSolutionFileType
                    };
                    break;
                case PackageLocation.CompiledProject:
                    fileTypes = new List<FileType>()
                    {
                        CommonFileTypes.SsisCompiledProjectFileType
                    };
                    break;
                default:
                    fileTypes = null;
                    break;
            }

            switch (SelectedPackageLocation)
            {
                case PackageLocation.FileSystem:
                    break;
                case PackageLocation.Unknown:
                    break;
                case PackageLocation.File:
                case PackageLocation.SsisSolution:
                case PackageLocation.CompiledProject:
                    if (fileTypes == null || fileTypes.Count < 1)
                    {
                        break;
                    }

                    // The filter always starts with a dot. Example: an extension of "ispac"
                    // becomes ".ispac", and ".ispac" stays as it is.
                    string filter = fileTypes[0].Extension.StartsWith(".", StringComparison.OrdinalIgnoreCase) ? fileTypes[0].Extension : "." + fileTypes[0].Extension;
                    // Picking a file is asked of whoever handles this message on the InstanceId
                    // channel. The chosen path comes back as a SelectFilesPostedMessage to
                    // OnLocalFileSystemFilesSelected.
                    Messenger.Default.Send(new SelectFilesRequestedMessage(filter, fileTypes, true), InstanceId);
                    break;
                case PackageLocation.SqlServer:
                {
                    // Server, package store and catalog each send their own request message
                    // carrying this instance. The replies arrive through the handlers registered
                    // in the constructor.
                    Messenger.Default.Send(new SelectSqlServerRequestedMessage(this), InstanceId);
                }
                    break;
                case PackageLocation.SsisServer:
                {
                    Messenger.Default.Send(new SelectSsisPackageStoreRequestedMessage(this), InstanceId);
                }
                    break;
                case PackageLocation.SsisCatalog:
                {
                    Messenger.Default.Send(new SelectSsisPackageCatalogRequestedMessage(this), InstanceId);
                }
                    break;
            }
        }

        /// <summary>
        /// Files the system objects on collection changed.
        /// </summary>
        /// <param name="sender">
        /// The source of the event.
        /// </param>
        /// <param name="e">
        /// The <see
        /// cref="NotifyCollectionChangedEventArgs"/> instance containing the event data.
        /// </param>
        private void FileSystemObjectsOnCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
        }

        /// <summary>
        /// Determines whether this instance is object selectable.
        /// </summary>
        /// <param name="packageLocation">The package location.</param>
        /// <param name="fileSystemObject">The file system object.</param>
        /// <returns>
        ///   <c>true</c> if the specified file system object is selectable; otherwise, <c>false</c>.
        /// </returns>
        /// <exception cref="ArgumentNullException"><paramref name="fileSystemObject"/></exception>
        private bool IsObjectSelectable(PackageLocation packageLocation, FileSystemObject fileSystemObject)
        {
            // Throws rather than returning false, so callers have to filter out null items first.
            if (fileSystemObject == null)
            {
                throw new ArgumentNullException("fileSystemObject");
            }

            // Packages are always selectable except in the compiled-project case. Container nodes
            // (projects, solution folders or files) become selectable only when
            // IsHierarchicalSelectionAllowed is true. Catalog folders are always selectable.
            switch (packageLocation)
            {
                case PackageLocation.File:
                    return fileSystemObject.SsisLocationType == FileSystemObjectType.File || (IsHierarchicalSelectionAllowed && fileSystemObject.SsisLocationType == FileSystemObjectType.SsisProject);
                case PackageLocation.SsisSolution:
                    return fileSystemObject.SsisLocationType == FileSystemObjectType.File || (IsHierarchicalSelectionAllowed && (fileSystemObject.SsisLocationType == FileSystemObjectType.SsisProject || fileSystemObject.SsisLocationType == FileSystemObjectType.SsisSolution));
                case PackageLocation.SsisCatalog:
                    return fileSystemObject.SsisLocationType == FileSystemObjectType.File || fileSystemObject.SsisLocationType == FileSystemObjectType.SsisCatalogFolder;
                case PackageLocation.CompiledProject:
                    // We can't support loading from an SP-generated .ispac file.
                    return fileSystemObject.SsisLocationType == FileSystemObjectType.File && (fileSystemObject.FullPath == null || !fileSystemObject.FullPath.EndsWith(".ispac", StringComparison.OrdinalIgnoreCase));
                default:
                    return fileSystemObject.SsisLocationType == FileSystemObjectType.File || (IsHierarchicalSelectionAllowed && fileSystemObject.SsisLocationType == FileSystemObjectType.File);
            }
        }

        /// <summary>
        /// Loads the file system objects by location.
        /// </summary>
        /// <param name="packageLocation">
        /// The location used to load the <paramref name="parentFileSystemObject" />.
        /// </param>
        /// <param name="parentFileSystemObject">
        /// The parent file system object with any existent children.
        /// </param>
        /// <param name="fileTypes">
        /// The file types.
        /// </param>
        /// <returns>
        /// <c>true</c> if loading file system objects by location succeeded; otherwise, <c>false</c>.
        /// </returns>
        /// <exception cref="ArgumentOutOfRangeException"><paramref name="packageLocation" /> was not valid
        /// </exception>
        private bool LoadFileSystemObjectsByLocation(PackageLocation packageLocation, FileSystemObject parentFileSystemObject, IEnumerable<FileType> fileTypes)
        {
            switch (packageLocation)
            {
                // Unknown (interactive), nothing to load.
                case PackageLocation.Unknown:
                    // Unknown loads nothing and returns false, but items are still marked
                    // selectable.
                    IsItemsSelectable = true;
                    return false;
                // FileSystem, selects any valid file based upon FileTypes.
                case PackageLocation.FileSystem:
                    IsItemsSelectable = true;
                    return LoadLocalFileSystemObjects(parentFileSystemObject, fileTypes);
                // File, packages of an SSIS project.
                case PackageLocation.File:
                    // This branch alone leaves IsItemsSelectable unchanged. CompiledProject
                    // may later clear it in SearchForAvailableSsisProjectWrappers.
                    return LoadSsisProjectFileSystemObjects(parentFileSystemObject, fileTypes);
                // SsisSolution, projects of a solution and their packages.
                case PackageLocation.SsisSolution:
                    IsItemsSelectable = true;
                    return LoadSsisSolutionFileSystemObjects(parentFileSystemObject, fileTypes);
                // Server, path to SQL Server and then to a Folder.
                case PackageLocation.SqlServer:
                    IsItemsSelectable = true;
                    return LoadSqlServerFileSystemObjects(parentFileSystemObject, _lastSelectedSqlServerMessage);
                // SsisServer, the SSIS package store.
                case PackageLocation.SsisServer:
                    IsItemsSelectable = true;
                    return LoadSqlPackageStoreFileSystemObjects(parentFileSystemObject, _lasSelectedSsisPackageStoreMessage);
                // SsisCatalog, SQL 2012 Integration Services Catalog
                case PackageLocation.SsisCatalog:
                    IsItemsSelectable = true;

                    // When the catalog root already has children, no reload happens and true is
                    // returned. The catalog load works on _rootFileSystemObject, not on the
                    // argument.
                    return (parentFileSystemObject != null && parentFileSystemObject.Children != null && parentFileSystemObject.Children.Count >= 1) || LoadSqlPackageCatalogFileSystemObjects(_lastSelectedSsisCatalogMessage);
                case PackageLocation.CompiledProject:
                    IsItemsSelectable = true;
                    return LoadSsisCompiledProjectFileSystemObjects(parentFileSystemObject, fileTypes);
                default:
                    // Any value outside the handled locations throws, so new PackageLocation
                    // members have to be added here.
                    throw new ArgumentOutOfRangeException("packageLocation");
            }
        }

        /// <summary>
        /// Loads the file system objects by location.
        /// </summary>
        /// <param name="parentFileSystemObject">
        /// The parent file system object with any existent children.
        /// </param>
        /// <param name="fileTypes">
        /// The file types.
        /// </param>
        /// <returns>
        /// <c>true</c> if loading was started.
        /// </returns>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "TODO: Review and remove")]
        private bool LoadLocalFileSystemObjects(FileSystemObject parentFileSystemObject, IEnumerable<FileType> fileTypes)
        {
            // Set busy state.
            IsBusy = true;

            // A null parent means the top level, which lists the local drives and replaces the
            // whole tree. Otherwise the children of the parent's folder are loaded into that
            // parent.
            bool isRootLevel = parentFileSystemObject == null;
            TaskScheduler uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();

            // The lambda runs on a worker thread and only reads parentFileSystemObject.FullPath.
            // Every collection change happens in the continuation on the UI thread.
            Task<IEnumerable<FileSystemObject>>.Factory.StartNew(() => isRootLevel ? FileSystemHelper.LoadLocalDrives() : FileSystemHelper.LoadChildrenOfFolder(parentFileSystemObject.FullPath))
                       .ContinueWith(task =>
                       {
                           try
                           {
                               // Exit if needed.
                               if (task == null)
                               {
                                   return false;
                               }

                               if (isRootLevel)
                               {
                                   _fileSystemObjects.Clear();
                                   AssignAllDescendantsIsSelectable(SelectedPackageLocation, task.Result);

                                   task.Result.Each(x => _fileSystemObjects.Add(x));
                                   Messenger.Default.Send(new FileSystemObjectsLoadedMessage(task.Result), InstanceId);
                               }
                               else if (parentFileSystemObject != null)
                               {
                                   // Existing children are replaced, not merged, so a refresh
                                   // shows the current folder contents.
                                   parentFileSystemObject.Children.Clear();

                                   // Folders and files are always kept. A package is kept only
                                   // when its path ends in one of the allowed extensions. With no
                                   // file types at all, every non-null item is kept.
                                   List<FileSystemObject> result = task.Result.Where(x => x != null && (x.SsisLocationType == FileSystemObjectType.Folder || x.SsisLocationType == FileSystemObjectType.File || fileTypes == null || (x.SsisLocationType == FileSystemObjectType.File && fileTypes.Any(fileType => x.FullPath.EndsWith(fileType.Extension, StringComparison.OrdinalIgnoreCase))))).ToList();

                                   // If assigning selectability throws, the items are still added,
                                   // with whatever IsSelectable value they already had.
                                   try
                                   {
                                       AssignAllDescendantsIsSelectable(SelectedPackageLocation, result);
                                       result.ForEach(parentFileSystemObject.Children.Add);
                                   }
                                   catch (Exception)
                                   {
                                       result.ForEach(parentFileSystemObject.Children.Add);
                                   }

                                   Messenger.Default.Send(new FileSystemObjectsLoadedMessage(result), InstanceId);
                               }

                               // This is also broadcast for the top level, with a null parent.
                               BroadcastPackageLocationChanged(parentFileSystemObject);

                               return true;
                           }
                           catch (AggregateException ex)
                           {
                               Exception exception = ex.InnerExceptions.First();
                               OnErrorEncountered(exception);

                               return false;
                           }
                           finally
                           {
                               IsBusy = false;
                           }
                       }, uiScheduler);

            return true;
        }

        /// <summary>
        /// Loads the file system objects by location.
        /// </summary>
        /// <param name="message">
        /// The message with settings for querying SSIS package catalogs.
        /// </param>
        /// <returns>
        /// <c>true</c> if loading file system objects by location succeeded; otherwise <c>false</c>.
        /// </returns>
        private bool LoadSqlPackageCatalogFileSystemObjects(SelectSsisPackageCatalogPostedMessage message)
        {
            // Without a selected catalog and a root node there is nothing to attach results to, so
            // the method returns false and stays idle.
            if (message == null || _rootFileSystemObject == null)
            {
                return false;
            }

            IsBusy = true;

            TaskScheduler uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();

            Task.Factory.StartNew(() =>
            {
                IEnumerable<ISsisCatalogWrapper> wrappers = SsisCatalogWrapperDetector.SsisCatalogWrappers;
                // Only the first supported catalog wrapper is used. Without one, the result is an
                // empty list and the root gets no children.
                ISsisCatalogWrapper wrapper = wrappers.FirstOrDefault(x => x.IsSupported);

                return ((wrapper != null ? wrapper.LoadSsisCatalogContents(message.InstanceName) : null) ?? Enumerable.Empty<FileSystemObject>()).ToList();
            })
                .ContinueWith(t =>
                {
                    try
                    {
                        // A faulted or cancelled load returns here without raising
                        // ErrorEncountered. IsBusy is still cleared in finally.
                        if (t.IsFaulted || t.IsCanceled)
                        {
                            return;
                        }

                        var subset = new List<FileSystemObject>();
                        // SsisCatalog nodes are left out and their descendants moved up, so the
                        // root's children start below the catalog level.
                        AddFilteredFileSystemObjectsToList(t.Result, new HashSet<FileSystemObjectType>
                        {
                            FileSystemObjectType.SsisCatalog
                        }, subset);

                        AssignAllDescendantsIsSelectable(SelectedPackageLocation, subset);

                        subset.ForEach(_rootFileSystemObject.Children.Add);

                        // Unlike the other loaders, this one reports all of the root's children,
                        // not only the newly added items.
                        Messenger.Default.Send(new FileSystemObjectsLoadedMessage(_rootFileSystemObject.Children), InstanceId);

                        BroadcastPackageLocationChanged(_rootFileSystemObject);
                    }
                    catch (AggregateException ex)
                    {
                        Exception exception = ex.InnerExceptions.First();
                        OnErrorEncountered(exception);
                    }
                    finally
                    {
                        IsBusy = false;
                    }
                }, uiScheduler);

            return true;
        }

        /// <summary>
        /// Loads the file system objects by location.
        /// </summary>
        /// <param name="parentFileSystemObject">
        /// The parent file system object with any existent children.
        /// </param>
        /// <param name="message">
        /// The message with settings for querying SSIS Package Stores.
        /// </param>
        /// <returns>
        /// <c>true</c> if loading file system objects by location succeeded; otherwise <c>false</c>.
        /// </returns>
        private bool LoadSqlPackageStoreFileSystemObjects(FileSystemObject parentFileSystemObject, SelectSsisPackageStorePostedMessage message)
        {
            if (message == null || parentFileSystemObject == null)
            {
                return false;
            }

            IsBusy = true;
            // Children are cleared before the load starts, so the duplicate filter below compares
            // against an empty list.
            parentFileSystemObject.Children.Clear();

            // The handler is captured in a local, so the worker uses the message that was current
            // when the load started.
            SelectSsisPackageStorePostedMessage internedMessage = message;

            TaskScheduler uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();

            // SelectedSsisVersion is read on the worker thread when the task runs, and read again
            // in the continuation. A change in between can make the query version differ from the
            // stamped version.
            Task<IEnumerable<FileSystemObject>>.Factory.StartNew(() => SqlServerDatabaseHelper.PopulateSsisPackageList(internedMessage.Instance, true, string.Empty, string.Empty, false, string.Empty, parentFileSystemObject.FullPath, true, SelectedSsisVersion))
                       .ContinueWith(task =>
                       {
                           try
                           {
                               // Exit if needed.
                               if (task.Result == null)
                               {
                                   return false;
                               }

                               var enumerable = task.Result as List<FileSystemObject> ?? task.Result.ToList();

                               if (!enumerable.Any() && parentFileSystemObject.SsisLocationType == FileSystemObjectType.File)
                               {
                                   // Workaround for pseudo directories with no files will not expand properly
                                   parentFileSystemObject.HasChildren = false;
                               }

                               List<FileSystemObject> actualResult = enumerable.Where(x => parentFileSystemObject.Children.All(child => string.Compare(child.FullPath, x.FullPath, StringComparison.OrdinalIgnoreCase) != 0)).ToList();

                               // Assign to the directory's version
                               parentFileSystemObject.SqlServerVersion = SelectedSsisVersion;
                               parentFileSystemObject.IsSqlServerVersionKnown = true;

                               // Assign to the packages' version
                               actualResult.Each(x =>
                               {
                                                     x.SqlServerVersion = SelectedSsisVersion;
                                                     x.IsSqlServerVersionKnown = true;
                                                 });

                               AssignAllDescendantsIsSelectable(SelectedPackageLocation, actualResult);

                               actualResult.ForEach(parentFileSystemObject.Children.Add);

                               Messenger.Default.Send(new FileSystemObjectsLoadedMessage(actualResult), InstanceId);

                               BroadcastPackageLocationChanged(parentFileSystemObject);

                               return true;
                           }
                           catch (AggregateException ex)
                           {
                               Exception exception = ex.InnerExceptions.First();
                               OnErrorEncountered(exception);

                               return false;
                           }
                           finally
                           {
                               IsBusy = false;
                           }
                       }, uiScheduler);

            return true;
        }

        /// <summary>
        /// Loads the file system objects by location.
        /// </summary>
        /// <param name="parentFileSystemObject">
        /// The parent file system object with any existent children.
        /// </param>
        /// <param name="sqlServerSelectedMessage">
        /// The message posted about connection to a SQL Server.
        /// </param>
        /// <returns>
        /// <c>true</c> if loading file system objects by location succeeded; otherwise <c>false</c>.
        /// </returns>
        private bool LoadSqlServerFileSystemObjects(FileSystemObject parentFileSystemObject, SelectSqlServerPostedMessage sqlServerSelectedMessage)
        {
            if (sqlServerSelectedMessage == null || parentFileSystemObject == null)
            {
                return false;
            }

            IsBusy = true;
            TaskScheduler uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();

            // The old children are removed before the server is queried, so a refresh replaces
            // them.
            parentFileSystemObject.Children.Clear();

            // Server loads pass SqlServerVersion.Unknown and false where the package-store load
            // passes its version and true.
            Task<IEnumerable<FileSystemObject>>.Factory.StartNew(() => SqlServerDatabaseHelper.PopulateSsisPackageList(sqlServerSelectedMessage.InstanceName, sqlServerSelectedMessage.IsWindowsAuthentication, sqlServerSelectedMessage.UserName, sqlServerSelectedMessage.Password, sqlServerSelectedMessage.IsTrustedConnection, sqlServerSelectedMessage.DatabaseName, parentFileSystemObject.FullPath, false, SqlServerVersion.Unknown))
                       .ContinueWith(task =>
                       {
                           try
                           {
                               // Exit if needed.
                               if (task.Result == null)
                               {
                                   return false;
                               }

                               var parsedProjectCollectionResult = task.Result as List<FileSystemObject> ?? task.Result.ToList();

                               if (!parsedProjectCollectionResult.Any() && parentFileSystemObject.SsisLocationType == FileSystemObjectType.File)
                               {
                                   // Workaround for pseudo directories with no files will not expand properly
                                   parentFileSystemObject.HasChildren = false;
                               }

                               List<FileSystemObject> actualResult = parsedProjectCollectionResult.Where(x => parentFileSystemObject.Children.All(child => string.Compare(child.FullPath, x.FullPath, StringComparison.OrdinalIgnoreCase) != 0)).ToList();
                               AssignAllDescendantsIsSelectable(SelectedPackageLocation, actualResult);
                               actualResult.ForEach(parentFileSystemObject.Children.Add);

                               Messenger.Default.Send(new FileSystemObjectsLoadedMessage(actualResult), InstanceId);

                               BroadcastPackageLocationChanged(parentFileSystemObject);

                               return true;
                           }
                           catch (AggregateException ex)
                           {
                               Exception exction = ex.InnerExceptions.First();
                               OnErrorEncountered(exction);

                               return false;
                           }
                           finally
                           {
                               IsBusy = false;
                           }
                       }, uiScheduler);

            return true;
        }

        /// <summary>
        /// Loads the file system objects by location.
        /// </summary>
        /// <param name="parentFileSystemObject">
        /// The parent file system object with any existent children.
        /// </param>
        /// <param name="fileTypes">
        /// The file types.
        /// </param>
        /// <returns>
        /// <c>true</c> if loading file system objects by location succeeded; otherwise <c>false</c>.
        /// </returns>
        private bool LoadSsisProjectFileSystemObjects(FileSystemObject parentFileSystemObject, IEnumerable<FileType> fileTypes)
        {
            IsBusy = true;

            // Clear.
            if (parentFileSystemObject == null)
            {
                // A null parent empties the whole tree, clears IsBusy and returns false.
                _fileSystemObjects.Clear();
                IsBusy = false;
                return false;
            }

            if (_fileSystemObjects.Count < 1)
            {
                _fileSystemObjects.Add(parentFileSystemObject);
            }

            // This is captured before the children are cleared. It tells a reload apart from a
            // first load.
            var isChildrenAlreadyPresent = parentFileSystemObject.Children != null && parentFileSystemObject.Children.Any();

            if (parentFileSystemObject.Children != null)
            {
                parentFileSystemObject.Children.Clear();
            }

            TaskScheduler uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();

            // The project file is parsed on a worker thread.
            Task<IEnumerable<FileSystemObject>>.Factory.StartNew(() => PackageHelper.LoadPackagesFromSsisProject(parentFileSystemObject.FullPath))
                       .ContinueWith(task =>
                       {
                           try
                           {
                               // Exit if needed.
                               if (task.Result == null)
                               {
                                   return false;
                               }

                               // Without file types every non-null item is kept. With file types,
                               // only packages with a matching extension are kept.
                               List<FileSystemObject> actualResult = task.Result.Where(x => x != null && (fileTypes == null || (x.SsisLocationType == FileSystemObjectType.File && fileTypes.Any(fileType => x.FullPath.EndsWith(fileType.Extension, StringComparison.OrdinalIgnoreCase))))).ToList();
                               AssignAllDescendantsIsSelectable(SelectedPackageLocation, actualResult);
                               actualResult.ForEach(parentFileSystemObject.Children.Add);

                               // On a reload that still yields children, the fresh children are
                               // reposted on SelectionChannelId. This replaces the stale instances
                               // held by coordinated view models.
                               if (isChildrenAlreadyPresent && parentFileSystemObject.Children.Any())
                               {
                                   Messenger.Default.Send(new SelectedItemsPostedMessage(this, parentFileSystemObject.Children, PackageLocation.File), SelectionChannelId);
                               }

                               Messenger.Default.Send(new FileSystemObjectsLoadedMessage(actualResult), InstanceId);

                               BroadcastPackageLocationChanged(parentFileSystemObject);

                               return true;
                           }
                           catch (AggregateException ex)
                           {
                               Exception exction = ex.InnerExceptions.First();
                               OnErrorEncountered(exction);

                               return false;
                           }
                           finally
                           {
                               IsBusy = false;
                           }
                       }, uiScheduler);

            return true;
        }

        /// <summary>
        /// Loads the file system objects by location.
        /// </summary>
        /// <param name="parentFileSystemObject">
        /// The parent file system object with any existent children.
        /// </param>
        /// <param name="fileTypes">
        /// The file types.
        /// </param>
        /// <returns>
        /// <c>true</c> if loading file system objects by location succeeded; otherwise <c>false</c>.
        /// </returns>
        private bool LoadSsisSolutionFileSystemObjects(FileSystemObject parentFileSystemObject, IEnumerable<FileType> fileTypes)
        {
            IsBusy = true;

            // Clear.
            if (parentFileSystemObject == null)
            {
                _fileSystemObjects.Clear();
                IsBusy = false;
                return false;
            }

            if (_fileSystemObjects.Count < 1)
            {
                _fileSystemObjects.Add(parentFileSystemObject);
            }

            parentFileSystemObject.Children.Clear();

            TaskScheduler uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();

            Task<IEnumerable<FileSystemObject>>.Factory.StartNew(() =>
            {
                // A Project node loads its packages and anything else is treated as a solution.
                // One method therefore serves both the root and expanded projects.
                FileSystemObjectType fileSystemObjectType = parentFileSystemObject.SsisLocationType;

                if (fileSystemObjectType == FileSystemObjectType.SsisProject)
                {
                    return PackageHelper.LoadPackagesFromSsisProject(parentFileSystemObject.FullPath);
                }

                return PackageHelper.LoadProjectsFromSsisSolution(parentFileSystemObject.FullPath);
            })
                       .ContinueWith(task =>
                       {
                           try
                           {
                               // Exit if needed.
                               if (task.Result == null)
                               {
                                   return false;
                               }

                               // With file types given, packages, projects and solution folders
                               // are kept only when their path ends in an allowed extension. Other
                               // types are dropped.
                               List<FileSystemObject> actualResult = task.Result.Where(x => x != null && (fileTypes == null || ((x.SsisLocationType == FileSystemObjectType.File || x.SsisLocationType == FileSystemObjectType.SsisProject || x.SsisLocationType == FileSystemObjectType.SsisSolution) && fileTypes.FirstOrDefault(fileType => x.FullPath.EndsWith(fileType.Extension, StringComparison.OrdinalIgnoreCase)) != null))).ToList();
                               AssignAllDescendantsIsSelectable(SelectedPackageLocation, actualResult);
                               actualResult.ForEach(parentFileSystemObject.Children.Add);

                               Messenger.Default.Send(new FileSystemObjectsLoadedMessage(actualResult), InstanceId);

                               // Expanding a project does not broadcast a location change. Only
                               // loading a solution level does.
                               if (parentFileSystemObject.SsisLocationType != FileSystemObjectType.SsisProject)
                               {
                                   BroadcastPackageLocationChanged(parentFileSystemObject);
                               }

                               return true;
                           }
                           catch (AggregateException ex)
                           {
                               Exception exction = ex.InnerExceptions.First();
                               OnErrorEncountered(exction);

                               return false;
                           }
                           finally
                           {
                               IsBusy = false;
                           }
                       }, uiScheduler);

            return true;
        }

        /// <summary>
        /// A standard OnErrorEncountered event handler to reduce code redundancy.
        /// </summary>
        /// <param name="exception">
        /// The exception.
        /// </param>
        private void OnErrorEncountered(Exception exception)
        {
            // This throws NullReferenceException after Cleanup, because Cleanup sets the event to
            // null.
            ErrorEncountered(this, new ErrorEventArgs(exception));
        }

        /// <summary>
        /// Called when [local file system files selected].
        /// </summary>
        /// <param name="message">
        /// The <see cref="SelectFilesPostedMessage" />.
        /// </param>
        private void OnLocalFileSystemFilesSelected(SelectFilesPostedMessage message)
        {
            // Messages this instance sent itself are ignored.
            if (message == null || message.Sender == this)
            {
                return;
            }

            // A new file replaces the whole context. The previous picks and the tree are cleared
            // before anything loads.
            if (SelectedItems != null)
            {
                SelectedItems.Clear();
            }

            // Load children.
            _fileSystemObjects.Clear();
            IsItemsSelectable = true;

            // Only the first selected path is used. An empty or blank path leaves the tree empty.
            var path = message.SelectedFileSystemObjects.FirstOrDefault();

            if (string.IsNullOrWhiteSpace(path))
            {
                return;
            }

            var fileInfo = new FileInfo(path);
            // FileInfo.Length throws FileNotFoundException for a path that does not exist. The
            // node's type is derived from the extension alone.
            var fileSystemObject = new FileSystemObject(fileInfo.FullName, fileInfo.Name, fileInfo.Length, PackageHelper.DetectFileSystemType(fileInfo.Extension), fileInfo.CreationTime, fileInfo.LastWriteTime, false);
            fileSystemObject.IsSelectable = IsObjectSelectable(SelectedPackageLocation, fileSystemObject);
            // The new node becomes the parent for the load, and the loaders add it as the root
            // when the tree is empty.
            LoadFileSystemObjectsByLocation(SelectedPackageLocation, fileSystemObject, _fileTypes);
        }

        /// <summary>
        /// Called when [package locations changed].
        /// </summary>
        /// <param name="message">
        /// The <see cref="PackageLocationsPostedMessage" />.
        /// </param>
        private void OnPackageLocationsChanged(PackageLocationsPostedMessage message)
        {
            if (SelectedItems != null)
            {
                SelectedItems.Clear();
            }

            IsItemsSelectable = true;
            // Locations are sorted by their numeric value, and the first one becomes the selected
            // location. That selection starts the reconfiguration in OnPropertyChanged. A null
            // list gives a null PackageLocations, and the selection is then left unchanged.
            PackageLocations = message.PackageLocations == null ? null : message.PackageLocations.OrderBy(x => (int) x).AsEnumerable();

            var packageLocotions = PackageLocations as IList<PackageLocation> ?? (PackageLocations != null ? PackageLocations.ToList() : new List<PackageLocation>());

            if (packageLocotions.Any())
            {
                SelectedPackageLocation = packageLocotions.First();
            }
        }

        /// <summary>
        /// Called when property value has changed.
        /// </summary>
        /// <param name="sender">
        /// The sending object.
        /// </param>
        /// <param name="args">
        /// The event arguments.
        /// </param>
        private void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
        {
            // Only a change of SelectedPackageLocation matters here. Every other property change
            // returns at once.
            if (args == null || string.IsNullOrWhiteSpace(args.PropertyName) || args.PropertyName != SelectedPackageLocationPropertyName)
            {
                return;
            }

            // Switching location always discards the tree and the root node, so no items from the
            // previous source remain.
            _fileSystemObjects.Clear();
            _rootFileSystemObject = null;

            switch (SelectedPackageLocation)
            {
                case PackageLocation.Unknown:
                case PackageLocation.FileSystem:
                    BrowseItemContent = null;
                    IsRootItemNeeded = false;
                    IsSqlServerVersionNeeded = false;
                    _fileTypes = new List<FileType>()
                    {
                        CommonFileTypes.SsisPackageFileType
                    };

                    // Unknown and FileSystem have no root to browse for, so the change is
                    // broadcast at once with a null object.
                    BroadcastPackageLocationChanged(null);
                    break;
                case PackageLocation.File:
                    BrowseItemContent = Strings.BrowseForSsisProject;
                    IsRootItemNeeded = true;
                    IsSqlServerVersionNeeded = false;
                    _fileTypes = new List<FileType>()
                    {
                        CommonFileTypes.SsisPackageFileType, CommonFileTypes.SsisProjectFileType, CommonFileTypes.VisualStudioSolutionFileType
                    };
                    break;
                case PackageLocation.SsisSolution:
                    BrowseItemContent = Strings.BrowseForSsisSolution;
                    IsRootItemNeeded = true;
                    IsSqlServerVersionNeeded = false;
                    _fileTypes = new List<FileType>()
                    {
                        CommonFileTypes.SsisPackageFileType, CommonFileTypes.SsisProjectFileType, CommonFileTypes.VisualStudioSolutionFileType
                    };
                    break;
                case PackageLocation.SqlServer:
                    BrowseItemContent = Strings.BrowseForSqlServer;
                    IsRootItemNeeded = true;
                    IsSqlServerVersionNeeded = false;
                    _fileTypes = new List<FileType>()
                    {
                        CommonFileTypes.SsisPackageFileType, CommonFileTypes.SsisProjectFileType, CommonFileTypes.VisualStudioSolutionFileType
                    };
                    break;
                case PackageLocation.SsisServer:
                    BrowseItemContent = Strings.BrowseForSsisPackageStore;
                    IsRootItemNeeded = true;
                    // Only the package store asks for a SQL Server version, which is used as
                    // SelectedSsisVersion when its contents load.
                    IsSqlServerVersionNeeded = true;
                    _fileTypes = new List<FileType>()
                    {
                        CommonFileTypes.SsisPackageFileType, CommonFileTypes.SsisProjectFileType, CommonFileTypes.VisualStudioSolutionFileType
                    };
                    break;
                case PackageLocation.SsisCatalog:
                    BrowseItemContent = Strings.BrowseForSsisPackageCatalog;
                    IsRootItemNeeded = true;
                    IsSqlServerVersionNeeded = false;
                    _fileTypes = new List<FileType>()
                    {
                        CommonFileTypes.SsisPackageFileType
                    };
                    // Catalog availability is checked in the background and sets
                    // IsSsisCatalogWrapperAvailable when done.
                    SearchForAvailableSsisCatalogWrappers();
                    break;
                case PackageLocation.CompiledProject:
                    BrowseItemContent = Strings.BrowseForSsisCompiledProject;
                    IsRootItemNeeded = true;
                    IsSqlServerVersionNeeded = false;
                    _fileTypes = new List<FileType>()
                    {
                        CommonFileTypes.SsisCompiledProjectFileType,
                        CommonFileTypes.SsisPackageFileType,
                        CommonFileTypes.SsisProjectFileType,
                        CommonFileTypes.VisualStudioSolutionFileType
                    };
                    // When no compiled-project wrapper is supported, the root item and item
                    // selection are switched off after the check.
                    SearchForAvailableSsisProjectWrappers();
                    break;
                default:
                    // Unhandled locations throw from inside the PropertyChanged handler, which
                    // means during the SelectedPackageLocation setter.
                    throw new InvalidOperationException("The Package Location was not valid.");
            }
        }

        /// <summary>
        /// Called when [remove item from selected items collection].
        /// </summary>
        /// <param name="itemToRemove">The item to remove.</param>
        private void OnRemoveItemFromSelectedItemsCollection(FileSystemObject itemToRemove)
        {
            if (itemToRemove == null || SelectedItems == null)
            {
                return;
            }

            // The item is removed by reference. The command refuses to run while IsBusy is true.
            SelectedItems.Remove(itemToRemove);
        }

        /// <summary>
        /// Called when [SQL server instance selected].
        /// </summary>
        /// <param name="message">
        /// The <see cref="SelectSqlServerPostedMessage"/>.
        /// </param>
        [LocalizableAttribute(false)]
        private void OnSqlServerInstanceSelected(SelectSqlServerPostedMessage message)
        {
            if (message == null || this == message.Sender)
            {
                return;
            }

            // The message is kept so that later loads and the selection message can reuse its
            // connection details.
            _lastSelectedSqlServerMessage = message;

            if (SelectedItems != null)
            {
                SelectedItems.Clear();
            }

            // Load children.
            _fileSystemObjects.Clear();
            IsItemsSelectable = true;

            // The server root gets the path "\" and the instance name. It is not selectable, and
            // its children load when it is expanded.
            _rootFileSystemObject = new FileSystemObject(@"\", message.InstanceName, 0, FileSystemObjectType.SqlServerInstance, DateTime.MinValue, DateTime.MinValue, true)
            {
                IsSelectable = false
            };

            _fileSystemObjects.Add(_rootFileSystemObject);
            BroadcastPackageLocationChanged(_rootFileSystemObject);
        }

        /// <summary>
        /// Occurs when [SSIS catalog selected].
        /// </summary>
        /// <param name="message">
        /// The <see cref="SelectSsisPackageCatalogPostedMessage"/>.
        /// </param>
        [LocalizableAttribute(false)]
        private void OnSsisCatalogSelected(SelectSsisPackageCatalogPostedMessage message)
        {
            if (message == null || this == message.Sender)
            {
                return;
            }

            _lastSelectedSsisCatalogMessage = message;

            if (SelectedItems != null)
            {
                SelectedItems.Clear();
            }

            // Load children.
            _fileSystemObjects.Clear();
            IsItemsSelectable = true;

            TaskScheduler uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();

            Task.Factory.StartNew(() =>
            {
                // The detector is initialised on a worker thread. Getting the catalog version and
                // building the root happen in the continuation on the UI thread.
                SsisCatalogWrapperDetector.Initialize();

                return SsisCatalogWrapperDetector.SsisCatalogWrappers.FirstOrDefault(x => x.IsSupported);
            })
                .ContinueWith(t =>
                {
                    // On failure no root is added and no error is raised, so the tree stays empty.
                    if (t.IsFaulted || t.IsCanceled)
                    {
                        return;
                    }

                    // Without a supported wrapper the version is Unknown, but it is still
                    // marked as known.
                    SqlServerVersion version = t.Result != null ? t.Result.GetSsisCatalogVersion(message.InstanceName, message.DatabaseName) : SqlServerVersion.Unknown;

                    _rootFileSystemObject = new FileSystemObject(@"\", message.InstanceName, 0, FileSystemObjectType.SsisCatalog,
                                                                 DateTime.MinValue, DateTime.MinValue, true, Enumerable.Empty<FileSystemObject>(),
                                                                 PackageLocation.SsisCatalog)
                    {
                        SqlServerVersion = version,
                        IsSqlServerVersionKnown = true,
                        IsSelectable = false
                    };

                    _fileSystemObjects.Add(_rootFileSystemObject);
                    BroadcastPackageLocationChanged(_rootFileSystemObject);
                }, uiScheduler);
        }

        /// <summary>
        /// Called when [SSIS package store selected].
        /// </summary>
        /// <param name="message">
        /// The <see cref="SelectSsisPackageStorePostedMessage"/>.
        /// </param>
        [LocalizableAttribute(false)]
        private void OnSsisPackageStoreSelected(SelectSsisPackageStorePostedMessage message)
        {
            if (message == null || this == message.Sender)
            {
                return;
            }

            _lasSelectedSsisPackageStoreMessage = message;

            if (SelectedItems != null)
            {
                SelectedItems.Clear();
            }

            // Load children.
            _fileSystemObjects.Clear();
            IsItemsSelectable = true;

            // This is built like the server root, with the package store instance as its name.
            _rootFileSystemObject = new FileSystemObject(@"\", message.Instance, 0, FileSystemObjectType.SqlServerInstance, DateTime.MinValue, DateTime.MinValue, true)
            {
                IsSelectable = false
            };

            _fileSystemObjects.Add(_rootFileSystemObject);
            BroadcastPackageLocationChanged(_rootFileSystemObject);
        }

        /// <summary>
        /// Reconciles the collection items against the previous selection and notifies the subscribers.
        /// </summary>
        /// <param name="selectionChangedEventArgs">
        /// The <see cref="EventArgs" /> instance containing the event data.
        /// </param>
        private void ReconcileAndNotifyChangedSelection(EventArgs selectionChangedEventArgs)
        {
            var selectionChanged = selectionChangedEventArgs as SelectionChangeEventArgs;

            if (selectionChanged == null)
            {
                return;
            }

            // Only a selection from a DataControl is reconciled. Other event args are ignored.
            var source = selectionChanged.Source as DataControl;

            if (source == null || source.SelectedItems == null)
            {
                return;
            }

            var selectedItems = source.SelectedItems.OfType<FileSystemObject>().ToList();

            if (SelectedItems != null)
            {
                // Entries no longer selected in the control are removed first. Then selected items
                // are added unless an entry with the same FullPath, compared case-insensitively,
                // is already present.
                SelectedItems.Where(x => !selectedItems.Contains(x))
                             .ToList()
                             .Each(x => SelectedItems.Remove(x));

                selectedItems.Where(selectedItem => SelectedItems.All(x => string.Compare(x.FullPath, selectedItem.FullPath, StringComparison.OrdinalIgnoreCase) != 0))
                             .Each(SelectedItems.Add);
            }

            // The message carries the control's current selection, not the SelectedItems
            // collection.
            var message = new SelectedItemsPostedMessage(this, selectedItems, SelectedPackageLocation);

            // Connection details are attached only for Server, and only after a server has been
            // chosen.
            if (SelectedPackageLocation == PackageLocation.SqlServer && _lastSelectedSqlServerMessage != null)
            {
                message.Instance = _lastSelectedSqlServerMessage.InstanceName;
                message.IsWindowsAuthentication = _lastSelectedSqlServerMessage.IsWindowsAuthentication;
                message.UserName = _lastSelectedSqlServerMessage.UserName;
                message.Password = _lastSelectedSqlServerMessage.Password;
                message.IsTrustedConnection = _lastSelectedSqlServerMessage.IsTrustedConnection;
                message.DatabaseName = _lastSelectedSqlServerMessage.DatabaseName;
            }
            else if (SelectedPackageLocation == PackageLocation.SsisServer || SelectedPackageLocation == PackageLocation.SsisCatalog)
            {
                message.Instance = SelectedPackageLocation == PackageLocation.SsisServer
                    ? (_lasSelectedSsisPackageStoreMessage != null ? _lasSelectedSsisPackageStoreMessage.Instance : null)
                    : (_lastSelectedSsisCatalogMessage != null ? _lastSelectedSsisCatalogMessage.InstanceName : null);
                message.DatabaseName = _lastSelectedSsisCatalogMessage != null ? _lastSelectedSsisCatalogMessage.DatabaseName : null;

                // not applicable, but can't be null
                message.IsWindowsAuthentication = true;
                message.UserName = null;
                message.Password = null;
            }

            Messenger.Default.Send(message, InstanceId);
        }

        /// <summary>
        /// Searches for available ssis catalog wrappers.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "General error trap")]
        private void SearchForAvailableSsisCatalogWrappers()
        {
            IsBusy = true;
            TaskScheduler uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();

            Task.Factory.StartNew(() =>
            {
                SsisCatalogWrapperDetector.Initialize();

                return SsisCatalogWrapperDetector.SsisCatalogWrappers.Any(x => x.IsSupported);
            })
                .ContinueWith(task =>
                {
                    try
                    {
                        if (task.IsFaulted || task.IsCanceled)
                        {
                            return;
                        }

                        // The flag is updated only when detection completes. A fault leaves its
                        // previous value.
                        IsSsisCatalogWrapperAvailable = task.IsCompleted && task.Result;
                    }
                    catch (AggregateException ex)
                    {
                        Exception exception = ex.Flatten().GetBaseException();
                        OnErrorEncountered(exception);
                    }
                    catch (Exception ex)
                    {
                        Exception exception = ex.GetBaseException();
                        OnErrorEncountered(exception);
                    }
                    finally
                    {
                        IsBusy = false;
                    }
                }, uiScheduler);
        }

        /// <summary>
        /// Searches for available ssis project wrappers.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "General error trap")]
        private void SearchForAvailableSsisProjectWrappers()
        {
            IsBusy = true;
            TaskScheduler uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();

            // Initialize runs on a worker thread. The wrapper list is read afterwards on the UI
            // thread.
            Task.Factory.StartNew(SsisProjectWrapperDetector.Initialize)
                .ContinueWith(task =>
                {
                    try
                    {
                        // When no wrapper is supported, the root item and selection are switched
                        // off.
                        IsSsisProjectWrapperAvailable = SsisProjectWrapperDetector.SsisProjectWrappers.Any(x => x.IsSupported);

                        if (IsSsisProjectWrapperAvailable)
                        {
                            return;
                        }

                        IsRootItemNeeded = false;
                        IsRootItemNeeded = false;
                        IsItemsSelectable = false;
                    }
                    catch (AggregateException ex)
                    {
                        Exception exception = ex.Flatten().GetBaseException();
                        OnErrorEncountered(exception);
                    }
                    catch (Exception ex)
                    {
                        Exception exception = ex.GetBaseException();
                        OnErrorEncountered(exception);
                    }
                    finally
                    {
                        IsBusy = false;
                    }
                }, uiScheduler);
        }
    }
}
