/*
 * Backs the Excel connection editor. On construction it copies FilePath from the wrapped
 * ExcelConnectionManager, and it lets the user pick a file through the dialog service. On Save it
 * validates the path and writes it back to the connection manager's FilePath property. The view
 * subscribes to RequestClose, which is raised after a successful Save and also by CloseCommand.
 */
using System;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.Excel;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Excel.ViewModel
{
    public class ExcelConnectionViewModel : ViewModelBase
    {
        public event Action RequestClose;

        private readonly ConnectionManager _connectionManager;
        private readonly ITfDialogService _dialogService;

        public ExcelConnectionViewModel(ConnectionManager connectionManager, ITfDialogService dialogService)
        {
            // Both dependencies are required, so a null one fails construction rather than failing
            // later when Save or ChooseFile runs.
            if (connectionManager == null)
                throw new ArgumentNullException("connectionManager");
            if (dialogService == null)
                throw new ArgumentNullException("dialogService");

            _connectionManager = connectionManager;
            _dialogService = dialogService;

            SaveCommand = new RelayCommand(this.Save);
            ChooseFileCommand = new RelayCommand<string>(this.ChooseFile);

            this.LoadProperties(connectionManager);
        }

        public void ChooseFile(string currentPath)
        {
            var filePath = this.ChooseFilePath(currentPath);
            this.FilePath = filePath;
        }

        private string ChooseFilePath(string currentPath, bool checkIfFileExists = true)
        {
            // The dialog starts in the user's documents folder unless a path is already set. In
            // that case it starts in that path's folder, so C:\data\a.xlsx starts in C:\data.
            var directoryLocation = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            if (!String.IsNullOrEmpty(currentPath))
            {
                directoryLocation = System.IO.Path.GetDirectoryName(currentPath);
            }
            string sExtension = "XLSX Files (*.xlsx)|*.xlsx*";
            string location = this._dialogService.OpenFileDialog(sExtension, directoryLocation, checkIfFileExists);
            // An empty result keeps the current path. Choosing nothing therefore leaves FilePath's
            // value the same, though its setter still raises a change notification.
            if (string.IsNullOrEmpty(location))
                return currentPath;

            return location;
        }

        private void LoadProperties(ConnectionManager connectionManager)
        {
            // Any inner object other than an ExcelConnectionManager leaves FilePath null. The
            // backing field is set directly because this runs in the constructor, before the form
            // assigns the view model as its DataContext.
            var connection = connectionManager.InnerObject as ExcelConnectionManager;
            if (connection == null)
                return;

            this._filePath = connection.FilePath;
        }

        private string _filePath;
        public string FilePath
        {
            get { return this._filePath; }
            set
            {
                this._filePath = value;
                this.RaisePropertyChanged(() => this.FilePath);
            }
        }

        public ICommand SaveCommand { get; private set; }

        private string Validate()
        {
            // Each message is appended ending in a newline, and an empty result means the input is
            // valid.
            var errors = string.Empty;

            if (string.IsNullOrEmpty(this.FilePath))
            {
                errors += "Please choose a file path.\n";
            }

            return errors;
        }

        private void Save()
        {
          try
          {
            var errors = Validate();
            if (!string.IsNullOrEmpty(errors))
            {
              _dialogService.ShowMessage(errors, "Validation failed.");
              return;
            }

            // Any exception from this write is reported by the catch below. In that case
            // RequestClose is not raised, so the window stays open.
            _connectionManager.Properties["FilePath"].SetValue(_connectionManager, this.FilePath);

            if (this.RequestClose != null)
              this.RequestClose();
          }
          catch (Exception exc)
          {
            this._dialogService.ShowMessage(exc.Message, "Could not save. Error occurred.");
          }
        }

        public RelayCommand<string> ChooseFileCommand { get; private set; }

        /// <summary>
        /// Close command.
        /// </summary>
        private RelayCommand _closeCommand;

        /// <summary>        
        /// Close the window. 
        /// </summary>
        public ICommand CloseCommand
        {
            get
            {
                // The command is created on first access and then reused, and CanClose always
                // allows it to run.
                return _closeCommand
                 ?? (_closeCommand = new RelayCommand(
                       Close,
                       CanClose));
            }
        }

        /// <summary>
        /// Close the window.        
        /// </summary>
        public virtual void Close()
        {
            if (this.RequestClose != null)
                    this.RequestClose();
        }

        /// <summary>
        /// Command action to determine if we can run Close.
        /// </summary>
        /// <returns>True if we can run Close. Else false.</returns>
        public virtual bool CanClose()
        {
            return true;
        }
    }
}
