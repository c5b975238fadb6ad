/*
 * Edits the settings of a package task that refreshes Power Query connections and Power Pivot
 * sheets in an Excel workbook. Saved values are read from the TaskHost properties at construction
 * and written back by Save, with both item lists stored as XML strings. Choosing a file starts a
 * background read of the workbook, which sends each list change back through progress reports so
 * the bound collections change on the UI thread. The loading indicator shown before the read is
 * hidden when the worker completes. Close and a successful Save raise RequestClose for the hosting
 * view.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Input;
using System.Xml.Serialization;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh;
using GarbeNix.TaskFactory.Tasks.UI;

namespace GarbeNix.TaskFactory.Tasks.UI.ExcelPowerRefresh.ViewModels 
{
    public class ExcelPowerRefreshViewModel : ViewModelBase
    {
        // Resources
        private readonly TaskHost _taskHost;
        private readonly ITfDialogService _dialogService;

        // Commands
        private RelayCommand _closeCommand;

        // Fields
        private int _executionTimeout;
        /// <summary>
        /// Starts true, but LoadProperties overwrites it with the saved RefreshAll value.
        /// </summary>
        private bool _refreshAll = true;
        private string _excelFilePath = string.Empty;
        /// <summary>
        /// Names as last read from the workbook by LoadExcelFile, replaced on each load.
        /// </summary>
        private List<string> _queriesFromExcel = new List<string>();
        private List<string> _pivotsFromExcel = new List<string>();
        /// <summary>
        /// Names checked against when building list items: a name found here starts selected.
        /// </summary>
        private readonly List<string> _queriesFromProperties = new List<string>();
        private readonly List<string> _pivotsFromProperties = new List<string>();
        /// <summary>
        /// Reads the workbook off the UI thread; wired up once in InitializeBackgroundWorker.
        /// </summary>
        private readonly BackgroundWorker _backgroundWorker1 = new BackgroundWorker();
        private ObservableCollection<QueryListItem> _powerQueryConnections = new ObservableCollection<QueryListItem>();
        private ObservableCollection<QueryListItem> _powerPivots = new ObservableCollection<QueryListItem>();

        public ExcelPowerRefreshViewModel(TaskHost taskHost, ITfDialogService dialogService)
        {
            _taskHost = taskHost;
            _dialogService = dialogService;
            SaveCommand = new RelayCommand(Save);
            ChooseFileCommand = new RelayCommand<string>(ChooseFile);
            RefreshFileCommand = new RelayCommand(RefreshFileProperties);

            // The worker is wired before LoadProperties because both steps set up state that later
            // commands use.
            InitializeBackgroundWorker();
            LoadProperties();
        }

        private void backgroundWorker1_DoWork(object sender, DoWorkEventArgs e)
        {
            var worker = sender as BackgroundWorker;
            // The argument is the path passed to RunWorkerAsync in RefreshFileProperties.
            LoadExcelFile(Convert.ToString(e.Argument), worker);
        }

        private void InitializeBackgroundWorker()
        {
            _backgroundWorker1.DoWork += backgroundWorker1_DoWork;
            _backgroundWorker1.RunWorkerCompleted += backgroundWorker1_RunWorkerCompleted;
            _backgroundWorker1.ProgressChanged += backgroundWorker1_ProgressChanged;
            // Without this flag, the ReportProgress calls in RefreshPowerQueryConnections would
            // throw.
            _backgroundWorker1.WorkerReportsProgress = true;
        }

        private void backgroundWorker1_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Runs on the thread that started the worker, so the bound collection is changed there
            // rather than on the worker thread.
            var progressAction = e.UserState as ProgressAction;
            if (progressAction == null)
                return;

            if (progressAction.Action == ProgressAction.ActionEnum.Add)
            {
                progressAction.ListItems.Add(progressAction.ListItem);
            }
            else
            {
                progressAction.ListItems.Remove(progressAction.ListItem);
            }
        }

        private void backgroundWorker1_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Exceptions inside LoadExcelFile are caught there, so this path only sees errors
            // thrown outside that try block.
            if(e.Error != null)
                _dialogService.ShowMessage(e.Error.Message, "Error");

            // Hides the indicator that RefreshFileProperties showed before the load began.
            _dialogService.HideLoading();

            RaisePropertyChanged("PowerQueryConnections");
            RaisePropertyChanged("PowerPivots");
        }


        private void LoadProperties()
        {
            // Writes the backing field rather than the ExcelFilePath property, so loading saved
            // settings does not start a workbook read.
            _excelFilePath = (string)_taskHost.Properties["ExcelFilePath"].GetValue(_taskHost);
            if (string.IsNullOrEmpty(_excelFilePath))
            {
                _excelFilePath = string.Empty;
            }
            else
            {
                IsFileChosen = true;
            }

            var queries = (string)_taskHost.Properties["PowerQueryConnectionsToRefresh"].GetValue(_taskHost);
            if (!string.IsNullOrEmpty(queries))
            {
                // Restores the saved list, including each item's IsSelected, from the XML that
                // Save wrote; an empty string keeps the empty collection.
                _powerQueryConnections = DeserializeQueryListItems(queries);
            }

            var pivots = (string)_taskHost.Properties["PowerPivotSheetsToRefresh"].GetValue(_taskHost);
            if (!string.IsNullOrEmpty(pivots))
            {
                _powerPivots = DeserializeQueryListItems(pivots);
            }

            _refreshAll = Convert.ToBoolean(_taskHost.Properties["RefreshAll"].GetValue(_taskHost));
            // Assigned through the property, so the view is notified of the loaded timeout.
            ExecutionTimeout = Convert.ToInt32(_taskHost.Properties["ExecutionTimeout"].GetValue(_taskHost));
        }

        #region Refresh File
        public RelayCommand RefreshFileCommand { get; private set; }

        private void RefreshFileProperties()
        {
            // The indicator stays up until RunWorkerCompleted calls HideLoading.
            _dialogService.ShowLoading("Loading File...");
            // Load from file
            _backgroundWorker1.RunWorkerAsync(_excelFilePath);
        }
        #endregion

        #region Choose File
        public RelayCommand SaveCommand { get; private set; }
        public RelayCommand<string> ChooseFileCommand { get; private set; }

        /// <summary>
        /// The file dialog opens in the folder of the current path, or in the Personal folder when
        /// there is no path; cancelling changes nothing.
        /// </summary>
        public void ChooseFile(string currentPath)
        {
            var initialPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            if (!string.IsNullOrEmpty(currentPath))
            {
                initialPath = Path.GetDirectoryName(currentPath);
            }

            var file = _dialogService.OpenFileDialog("Excel Files (*.xlsx)|*.xlsx", initialPath);

            if (string.IsNullOrEmpty(file))
            {
                return;
            }

            // clear values before the new file is loaded
            PowerQueryConnections.Clear();
            // With both lists empty, the merge in RefreshPowerQueryConnections adds every item
            // from the new file and removes none.
            PowerPivots.Clear();

            // Goes through the setter, which starts the background load when the file exists.
            ExcelFilePath = file;
        }
        #endregion

        #region Save / Close

        public ICommand CloseCommand
        {
            get
            {
                // Created on first access and reused; CanClose returns true, so the command is
                // always enabled.
                return _closeCommand ?? (_closeCommand = new RelayCommand(() => Close(), () => CanClose()));
            }
        }

        /// <summary>
        /// Called when the current view needs to be closed.
        /// </summary>
        public event Action RequestClose;

        /// <summary>
        /// Method that fires the RequestClose event.
        /// </summary>
        public virtual void Close()
        {
            if (RequestClose != null)
            {
                RequestClose();
            }
        }

        /// <summary>
        /// Method that indicates whether the Close method can be called or not.
        /// </summary>
        public virtual bool CanClose()
        {
            return true;
        }

        private void Save()
        {
            try
            {
                // validate stuff here
                var error = Validate();
                if (!string.IsNullOrEmpty(error))
                {
                    _dialogService.ShowMessage(error, "Validation failed.");
                    return;
                }

                // populate properties
                _taskHost.Properties["ExcelFilePath"].SetValue(_taskHost, ExcelFilePath);
                _taskHost.Properties["RefreshAll"].SetValue(_taskHost, RefreshAll);
                _taskHost.Properties["ExecutionTimeout"].SetValue(_taskHost, ExecutionTimeout);
                // Stored as XML so LoadProperties can rebuild the list and its selections with
                // DeserializeQueryListItems.
                _taskHost.Properties["PowerQueryConnectionsToRefresh"].SetValue(_taskHost, SerializeToString(PowerQueryConnections));
                _taskHost.Properties["PowerPivotSheetsToRefresh"].SetValue(_taskHost, SerializeToString(PowerPivots));
                
                // Do the close
                RequestClose();
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture, "Could not save. Error was '{0}'", ex.Message), "Error saving.");
            }
        }

        #endregion

        #region Validate

        /// <summary>
        /// Collects every failing rule into one message; for example, an empty path with RefreshAll
        /// off and nothing selected yields both messages joined by a newline.
        /// </summary>
        private string Validate()
        {
            var formError = string.Empty;
            if (string.IsNullOrEmpty(ExcelFilePath))
            {
                formError += "A file must be chosen.\n";
            }

            if (RefreshAll == false)
            {
                // do they have anything checked for refresh?
                if (!PowerQueryConnections.Any(x => x.IsSelected) && !PowerPivots.Any(x => x.IsSelected))
                {
                    formError += "You must select at least on connection or pivot sheet to refresh.";
                }
            }

            return formError;
        }

        #endregion

        #region ListBox building
        private ObservableCollection<QueryListItem> BuildPowerQueryConnections(List<string> queriesFromExcel)
        {
            var connections = new ObservableCollection<QueryListItem>();
            foreach (var query in queriesFromExcel)
            {
                // The new item starts selected when its name appears in the saved-names list.
                connections.Add(new QueryListItem(query, _queriesFromProperties.Contains(query)));
            }

            return connections;
        }

        private ObservableCollection<QueryListItem> BuildPowerPivots(List<string> pivotsFromExcel)
        {
            var pivots = new ObservableCollection<QueryListItem>();
            foreach (var pivot in pivotsFromExcel)
            {
                pivots.Add(new QueryListItem(pivot, _pivotsFromProperties.Contains(pivot)));
            }
            return pivots;
        }

        #endregion

        #region Load Excel
        /// <summary>
        /// Runs on the worker thread: reads both name lists, builds fresh items, and merges them
        /// into the bound collections through progress reports. The reader is closed in finally
        /// whether or not reading failed.
        /// </summary>
        private void LoadExcelFile(string file, BackgroundWorker worker)
        {
            ExcelPropertiesReader excelReader = null;
            try
            {
                excelReader = new ExcelPropertiesReader(file);
                _queriesFromExcel = excelReader.GetPowerQueryConnections();
                _pivotsFromExcel = excelReader.GetPowerPivotSheets();

                var connections = BuildPowerQueryConnections(_queriesFromExcel);
                var pivots = BuildPowerPivots(_pivotsFromExcel);

                RefreshPowerQueryConnections(worker, connections, _powerQueryConnections);
                // The same merge routine serves the pivot sheets, since both lists hold
                // QueryListItem entries matched by Name.
                RefreshPowerQueryConnections(worker, pivots, _powerPivots);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture, "Could not load excel file. Error was '{0}'", ex.Message), "Error opening file");
            }
            finally
            {
                if (excelReader != null)
                    excelReader.Close();
            }
        }

        /// <summary>
        /// Merges by Name: items already shown are kept with their current selection, new names are
        /// added, and names no longer in the workbook are removed. For example, shown [A, B] and
        /// workbook [B, C] queue an add of C and a removal of A, leaving B and C with B unchanged.
        /// </summary>
        private void RefreshPowerQueryConnections(BackgroundWorker worker, ObservableCollection<QueryListItem> connections, ObservableCollection<QueryListItem> items)
        {
            // A snapshot of the collection, so the comparisons here are not affected by the adds
            // and removals the UI thread applies while this loop runs.
            var existing = items.ToList();

            // Add what is missing
            foreach (var connection in connections.Where(connection => existing.FirstOrDefault(x => x.Name == connection.Name) == null))
            {
                var add = new ProgressAction();
                add.Action = ProgressAction.ActionEnum.Add;
                add.ListItem = connection;
                add.ListItems = items;
                worker.ReportProgress(1, add);
            }

            // Remove what is extra
            var removed = new ObservableCollection<QueryListItem>();
            foreach (var connection in existing)
            {
                if (connections.FirstOrDefault(x => x.Name == connection.Name) == null)
                {
                    removed.Add(connection);
                }
            }

            foreach (var r in removed)
            {
                var remove = new ProgressAction();
                remove.Action = ProgressAction.ActionEnum.Remove;
                remove.ListItem = r;
                remove.ListItems = items;
                worker.ReportProgress(1, remove);
            }
        }
        #endregion

        #region Public Properties

        public bool IsFileChosen { get; private set; }

        public bool RefreshAll
        {
            get { return _refreshAll; }
            set
            {
                _refreshAll = value;
                RaisePropertyChanged("RefreshAll");
                // The tab control depends on RefreshAll, so its enabled state is re-evaluated too.
                RaisePropertyChanged("IsTabControlEnabled");
            }
        }

        public int ExecutionTimeout
        {
            get { return _executionTimeout; }
            set
            {
                // Equal values are skipped so no redundant change notification is raised.
                if (_executionTimeout == value)
                    return;

                _executionTimeout = value;
                RaisePropertyChanged("ExecutionTimeout");
            }
        }

        public string ExcelFilePath
        {
            get { return _excelFilePath; }
            set 
            {
                _excelFilePath = value;
                // A path to a file that does not exist is stored, but raises no notification and
                // starts no load.
                if (!File.Exists(value))
                {
                    return;
                }

                // Starts the background read of the new path; the notifications below then enable
                // the tab control when RefreshAll is off.
                RefreshFileProperties();
                _excelFilePath = value;

                RaisePropertyChanged("ExcelFilePath");
                IsFileChosen = true;
                RaisePropertyChanged("IsFileChosen");
                RaisePropertyChanged("IsTabControlEnabled");
            }
        }

        public ObservableCollection<QueryListItem> PowerQueryConnections
        {
            get { return _powerQueryConnections; }
            set
            {
                _powerQueryConnections = value;
                RaisePropertyChanged("PowerQueryConnections");
            }
        }

        public ObservableCollection<QueryListItem> PowerPivots
        {
            get { return _powerPivots; }
            set
            {
                _powerPivots = value;
                RaisePropertyChanged("PowerPivots");
            }
        }

        public bool IsTabControlEnabled 
        {
            // Item lists can only be edited once a file is chosen and RefreshAll is off.
            get { return IsFileChosen && !RefreshAll; }
        }
        #endregion

        #region Serializing a collection

        public ObservableCollection<QueryListItem> DeserializeQueryListItems(string items)
        {
            // Reads the format SerializeToString writes; malformed XML makes Deserialize throw.
            var xmlSerializer = new XmlSerializer(typeof(ObservableCollection<QueryListItem>));

            using (StringReader reader = new StringReader(items))
            {
                return (ObservableCollection<QueryListItem>)xmlSerializer.Deserialize(reader);
            }
        }


        private string SerializeToString(ObservableCollection<QueryListItem> items)
        {
            // Uses the runtime type of the collection, which matches the type
            // DeserializeQueryListItems expects when it is an ObservableCollection of
            // QueryListItem.
            var xmlSerializer = new XmlSerializer(items.GetType());

            using (var textWriter = new StringWriter())
            {
                xmlSerializer.Serialize(textWriter, items);
                return textWriter.ToString();
            }
        }

        #endregion
    }

    /// <summary>
    /// Carries one add or remove of one item from the worker thread to ProgressChanged, naming the
    /// collection it applies to.
    /// </summary>
    public class ProgressAction
    {
        public enum ActionEnum
        {
            Add,
            Remove
        }

        public QueryListItem ListItem { get; set; }
        public ObservableCollection<QueryListItem> ListItems { get; set; }

        public ActionEnum Action { get; set; }
    }
}
