/*
 * Edits one ProcessXmlaAction that targets a database, cube, dimension or table, and keeps the
 * action's fields in step with what the user picks. The constructor copies the server, flags, ids
 * and process mode from the action and builds a "database/child" path text. Connect clears the
 * tree and runs ConnectTask on a background task. That task reads the server's objects, builds one
 * root item per database with a children function chosen by _type, and then, on the dispatcher,
 * adds the items and reselects the one whose path matches the saved text. The selection and
 * process-mode setters write back into the action through UpdateActionOnItem and raise
 * CommitRequiredHandler.
 */
namespace GarbeNix.LegiTest.Ssas.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Threading.Tasks;
    using Actions;
    using App.Ssas.TestSuiteWizard;
    using Common.Helper;
    using CarbonFramework;
    using Core.Schema;
    using Enums;
    using GalaSoft.MvvmLight.Command;
    using Helpers;
    using UI.Dialog;
    using UI.Helper;

    public class ProcessItemEditorViewModel : MessengerViewModel
    {
        private readonly SsasItemType _type;
        private readonly ProcessXmlaAction _action;
        private string _serverName;
        private bool _failOnProcessFailure;
        /// <summary>
        /// Database id read from the action at construction. UpdateActionOnItem puts it back into
        /// the action when the selection is cleared.
        /// </summary>
        private readonly string _databaseId;
        /// <summary>
        /// Child id (cube, dimension or table) read at construction. It stays null when _type is
        /// Database, or when the action's runtime type does not match _type.
        /// </summary>
        private readonly string _childId;
        private SsasItem _selectedItem;
        private ClassicProcessMode _selectedClassicProcessMode;
        private bool _isBusy;
        /// <summary>
        /// Path-like text shown for the current target. ConnectTask matches it case-insensitively
        /// against item paths to restore the selection after loading.
        /// </summary>
        private string _selectedItemText;

        public ProcessItemEditorViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider,
            SsasItemType type, ProcessXmlaAction action)
            : base(token, dispatcher, dialogProvider)
        {
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }

            _type = type;
            _action = action;

            // Connect is only enabled for a non-blank server name. The ServerName setter calls
            // RaiseCanExecuteChanged so the command follows edits.
            ConnectCommand = new RelayCommand(Connect, () => !string.IsNullOrWhiteSpace(ServerName));
            // Backing fields are assigned directly rather than through the setters, so
            // constructing the view model neither writes back to the action nor raises change or
            // commit events.
            _serverName = action.Server;
            _failOnProcessFailure = action.FailOnProcessFailure;

            ProcessModes = new ObservableCollection<ClassicProcessMode>(action.ValidProcessModes);
            _selectedItemText = _action.DatabaseId;
            _databaseId = _action.DatabaseId;
            // For example, DatabaseId "Sales" and a cube action with CubeId "Orders" give the text
            // "Sales/Orders". There is no Database case, so a database target keeps just "Sales".
            switch (_type)
            {
                case SsasItemType.Cube:
                    var cubeAction = _action as ProcessCubeAction;
                    if (cubeAction != null)
                    {
                        _childId = cubeAction.CubeId;
                        _selectedItemText = _selectedItemText + "/" + _childId;
                    }

                    break;
                case SsasItemType.Dimension:
                    var dimensionAction = _action as ProcessDimensionAction;
                    if (dimensionAction != null)
                    {
                        _childId = dimensionAction.DimensionId;
                        _selectedItemText = _selectedItemText + "/" + _childId;
                    }

                    break;
                case SsasItemType.Table:
                    var tableAction = _action as ProcessTableAction;
                    if (tableAction != null)
                    {
                        _childId = tableAction.TableId;
                        _selectedItemText = _selectedItemText + "/" + _childId;
                    }

                    break;
            }

            _selectedClassicProcessMode = _action.ClassicProcessMode;
            RootItems = new ObservableCollection<SsasItem>();
        }

        public event EventHandler CommitRequiredHandler;

        /// <summary>
        /// Calls the delegate only when _action really is a T. If _type and the action's class
        /// disagree, the update does nothing.
        /// </summary>
        private void RunActionOnItem<T>(Action<T> action) where T : ProcessXmlaAction
        {
            T cubeAction = _action as T;

            if (cubeAction != null)
            {
                action.Invoke(cubeAction);
            }
        }

        private void Connect()
        {
            // IsBusy goes true before the work starts; the finally block in ConnectTask sets it
            // back through the dispatcher.
            IsBusy = true;
            RootItems.Clear();
            // ConnectTask runs off the UI thread, so it touches RootItems and the bound properties
            // only through Dispatch.
            Task.Factory.StartNew(ConnectTask);
        }

        [SuppressMessage("Microsoft.Usage", "CA2208:InstantiateArgumentExceptionsCorrectly",
            Justification = "The parameter has been validated correctly")]
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Error is marshalled.")]
        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Not complex.")]
        private void ConnectTask()
        {
            try
            {
                // ServerName is passed through the action's GetParameterizedValue before the
                // reader is created.
                IObjectReader objectReader = SsasProviderHelper.CreateObjectReader(_action.GetParameterizedValue(() => ServerName), null, false);
                if (objectReader == null)
                {
                    // A missing reader is turned into an exception so it takes the same catch path
                    // and is shown to the user like any other load failure.
                    throw new ArgumentNullException("reader", "Failure retrieving object reader when attempting to load items");
                }

                ICarbonObject rootObject = objectReader.ReadObjects();
                Func<ICarbonObject, Func<IEnumerable<SsasItem>>> childrenSelector = CreateChildrenSelector();
                // Each object under "/Databases/" becomes a Database root item, with its children
                // function from CreateChildrenSelector and its pre-1200 flag.
                List<SsasItem> newItems = ObjectPathResolver.FindObjectsByPath(rootObject, "/Databases/")
                    .Select(database => new SsasItem(database, childrenSelector(database), SsasItemType.Database, SsasProviderHelper.IsDatabasePre1200(database)))
                    .ToList();
                Dispatch(() =>
                {
                    newItems.Each(RootItems.Add);
                    // Searches the whole flattened tree, roots included, and takes the first item
                    // whose Path equals SelectedItemText ignoring case. With no match,
                    // SelectedItem becomes null; if it was not already null, UpdateActionOnItem
                    // then restores the constructor's ids.
                    SelectedItem = newItems.SelectMany(item => item.Flatten(x => x.Children))
                        .FirstOrDefault(x => string.Equals(x.Path, SelectedItemText, StringComparison.OrdinalIgnoreCase));
                });
            }
            catch (Exception exc)
            {
                // Any failure while reading or building items is reported in a dialog on the
                // dispatcher; RootItems keeps whatever was added, which is nothing if the failure
                // came before Dispatch.
                Dispatch(() => DialogProvider.ShowException(exc, "Loading items", true, GetType().Assembly));
            }
            finally
            {
                // Runs on success and on failure, so the busy state is always cleared.
                Dispatch(() => IsBusy = false);
            }
        }

        internal Func<ICarbonObject, Func<IEnumerable<SsasItem>>> CreateChildrenSelector()
        {
            // Default for Database and any other type: databases get a null children function.
            Func<ICarbonObject, Func<IEnumerable<SsasItem>>> childrenSelector = database => null;
            switch (_type)
            {
                case SsasItemType.Cube:
                    // Cube targets list the database's cubes, each marked with the database's
                    // pre-1200 flag.
                    childrenSelector = database => () =>
                    {
                        bool isPre1200Compatibility = SsasProviderHelper.IsDatabasePre1200(database);
                        return ObjectPathResolver.FindObjectsByPath(database, "./Cubes/")
                            .Select(cube => new SsasItem(cube, null, SsasItemType.Cube, isPre1200Compatibility));
                    };
                    break;
                case SsasItemType.Dimension:
                    childrenSelector = database => () =>
                    {
                        bool isPre1200Compatibility = SsasProviderHelper.IsDatabasePre1200(database);
                        return ObjectPathResolver.FindObjectsByPath(database, "./Dimensions/")
                            .Select(dimension => new SsasItem(dimension, null, SsasItemType.Dimension, isPre1200Compatibility));
                    };
                    break;
                case SsasItemType.Table:
                    // Tabular databases at compatibility 1200 or later list tables, flagged false.
                    // All other databases list dimensions as Dimension items. Selecting such an
                    // item still runs the Table branch of UpdateActionOnItem, because that switch
                    // uses _type and not the item's type.
                    childrenSelector = database => () =>
                    {
                        bool isPre1200Compatibility = SsasProviderHelper.IsDatabasePre1200(database);
                        if (SsasProviderHelper.IsDatabaseTabular(database))
                        {
                            if (!isPre1200Compatibility)
                            {
                                return ObjectPathResolver.FindObjectsByPath(database, "./Tables/")
                                    .Select(table => new SsasItem(table, null, SsasItemType.Table, false));
                            }
                        }

                        return ObjectPathResolver.FindObjectsByPath(database, "./Dimensions/")
                            .Select(dimension => new SsasItem(dimension, null, SsasItemType.Dimension, isPre1200Compatibility));
                    };
                    break;
            }

            return childrenSelector;
        }

        public string ServerName
        {
            get { return _serverName; }
            set
            {
                if (_serverName == value)
                {
                    return;
                }

                _serverName = value;
                // The new value goes straight into the action; this setter raises no
                // CommitRequiredHandler.
                _action.Server = value;
                RaisePropertyChanged(() => ServerName);
                ConnectCommand.RaiseCanExecuteChanged();
            }
        }

        public bool FailOnProcessFailure
        {
            get { return _failOnProcessFailure; }
            set
            {
                if (_failOnProcessFailure == value)
                {
                    return;
                }

                _failOnProcessFailure = value;
                _action.FailOnProcessFailure = value;
                RaisePropertyChanged(() => FailOnProcessFailure);
                // Tells the owner the action changed and needs committing; the other editing
                // setters do the same.
                CommitRequiredHandler.Raise(this);
            }
        }

        public SsasItem SelectedItem
        {
            get { return _selectedItem; }
            set
            {
                if (_selectedItem == value)
                {
                    return;
                }

                _selectedItem = value;
                // Runs before the notifications, so the action and SelectedItemText already hold
                // the new target when listeners react.
                UpdateActionOnItem();
                RaisePropertyChanged(() => SelectedItem);
                RaisePropertyChanged(() => SelectedItemText);
                CommitRequiredHandler.Raise(this);
            }
        }

        public ClassicProcessMode SelectedClassicProcessMode
        {
            get { return _selectedClassicProcessMode; }
            set
            {
                if (Equals(_selectedClassicProcessMode, value))
                {
                    return;
                }

                _selectedClassicProcessMode = value;
                // UpdateActionOnItem rewrites the ids as well as the mode, from the selection or
                // from the saved constructor values.
                UpdateActionOnItem();
                RaisePropertyChanged(() => SelectedClassicProcessMode);
                CommitRequiredHandler.Raise(this);
            }
        }

        public ObservableCollection<SsasItem> RootItems { get; }

        /// <summary>
        /// Filled once from the action's ValidProcessModes and never refreshed.
        /// </summary>
        public ObservableCollection<ClassicProcessMode> ProcessModes { get; private set; }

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
                RaisePropertyChanged(() => IsBusy);
            }
        }

        public RelayCommand ConnectCommand { get; }

        /// <summary>
        /// The setter only stores the text and notifies; it does not change the action.
        /// </summary>
        public string SelectedItemText
        {
            get { return _selectedItemText; }
            set
            {
                if (_selectedItemText == value)
                {
                    return;
                }

                _selectedItemText = value;
                RaisePropertyChanged(() => SelectedItemText);
            }
        }

        /// <summary>
        /// Copies the current target into the action. With a selected item it uses the item's id
        /// and, when the item has a parent, the parent's id as DatabaseId, otherwise null. Without
        /// a selection it goes back to the ids read at construction. It finishes by updating
        /// SelectedItemText.
        /// </summary>
        private void UpdateActionOnItem()
        {
            if (_selectedItem != null)
            {
                switch (_type)
                {
                    case SsasItemType.Cube:
                        RunActionOnItem<ProcessCubeAction>(action =>
                        {
                            action.CubeId = _selectedItem.Id;
                            action.DatabaseId = _selectedItem.Parent?.Id;
                            action.ClassicProcessMode = SelectedClassicProcessMode;
                        });

                        break;
                    case SsasItemType.Database:
                        RunActionOnItem<ProcessDatabaseAction>(action =>
                        {
                            action.DatabaseId = _selectedItem.Id;
                            action.ClassicProcessMode = SelectedClassicProcessMode;
                            // Only the database and table branches copy the pre-1200 flag into the
                            // action.
                            action.IsPre1200Compatibility = _selectedItem.IsPre1200Compatibility;
                        });

                        break;
                    case SsasItemType.Dimension:
                        RunActionOnItem<ProcessDimensionAction>(action =>
                        {
                            action.DimensionId = _selectedItem.Id;
                            action.DatabaseId = _selectedItem.Parent?.Id;
                            action.ClassicProcessMode = SelectedClassicProcessMode;
                        });
                        break;
                    case SsasItemType.Table:
                        RunActionOnItem<ProcessTableAction>(action =>
                        {
                            action.TableId = _selectedItem.Id;
                            action.DatabaseId = _selectedItem.Parent?.Id;
                            action.IsPre1200Compatibility = _selectedItem.IsPre1200Compatibility;
                            action.ClassicProcessMode = SelectedClassicProcessMode;
                        });
                        break;
                }

                // The text follows the selected item's own Path, so a later reconnect can find it
                // again.
                SelectedItemText = _selectedItem.Path;
                return;
            }

            // Restore path: for example, a cube target built with "Sales" and "Orders" writes
            // those ids back and shows "Sales/Orders". If _childId is null, the text becomes
            // "Sales/".
            string selectedText = string.Empty;
            switch (_type)
            {
                case SsasItemType.Cube:
                    RunActionOnItem<ProcessCubeAction>(action =>
                    {
                        action.DatabaseId = _databaseId;
                        action.CubeId = _childId;
                        action.ClassicProcessMode = SelectedClassicProcessMode;
                    });

                    selectedText = _databaseId + "/" + _childId;
                    break;
                case SsasItemType.Database:
                    // Only the database id and mode are restored; _childId is not used for a
                    // database target.
                    RunActionOnItem<ProcessDatabaseAction>(action =>
                    {
                        action.DatabaseId = _databaseId;
                        action.ClassicProcessMode = SelectedClassicProcessMode;
                    });

                    selectedText = _databaseId;
                    break;
                case SsasItemType.Dimension:
                    RunActionOnItem<ProcessDimensionAction>(action =>
                    {
                        action.DatabaseId = _databaseId;
                        action.DimensionId = _childId;
                        action.ClassicProcessMode = SelectedClassicProcessMode;
                    });
                    selectedText = _databaseId + "/" + _childId;
                    break;
                case SsasItemType.Table:
                    RunActionOnItem<ProcessTableAction>(action =>
                    {
                        action.DatabaseId = _databaseId;
                        action.TableId = _childId;
                        action.ClassicProcessMode = SelectedClassicProcessMode;
                    });
                    selectedText = _databaseId + "/" + _childId;
                    break;
            }

            SelectedItemText = selectedText;
        }
    }
}
