/*
 * View model for the Azure Storage connection dialog. It reads the account name and key from the
 * connection manager's inner object and exposes them as bindable properties. On save it validates
 * them, writes them back as SSIS properties and raises RequestClose. Testing lists the storage
 * containers on a BackgroundWorker, and a flag that is set when the test starts and cleared when
 * it completes decides whether the test command can execute.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AzureStorage.ViewModel
{
    using System;
    using System.Globalization;
    using System.Linq;
    using System.Windows.Input;
    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;
    using Microsoft.SqlServer.Dts.Runtime;
    using GarbeNix.TaskFactory.ConnectionManagers.AzureStorage;

    public class AzureStorageConnectionViewModel : ViewModelBase
    {
        private readonly ConnectionManager _connectionManager;
        private readonly ITfDialogService _dialogService;
        /// <summary>
        /// These start empty and stay empty when the inner object is not an
        /// AzureStorageConnectionManager.
        /// </summary>
        private string _accountName = string.Empty;
        private string _accountKey = string.Empty;
        private string _testResults = string.Empty;

        public event Action RequestClose;

        public AzureStorageConnectionViewModel(ConnectionManager connectionManager, ITfDialogService dialogService)
        {
            // Validate arguments.
            if (connectionManager == null) { throw new ArgumentNullException("connectionManager"); }
            if (dialogService == null) { throw new ArgumentNullException("dialogService"); }

            this._connectionManager = connectionManager;
            this._dialogService = dialogService;

            // Set up the commands.
            this.SaveCommand = new RelayCommand(this.Save);
            // IsRunningTestConnection returns true when no test is running, so the command is
            // enabled only while idle.
            this.TestConnectionCommand = new RelayCommand(this.TestConnection, this.IsRunningTestConnection);
           
            // Load configuration properties from SSIS.
            this.LoadProperties(connectionManager);
            // The worker is created by its field initializer, so only the event handlers are
            // attached here.
            this.InitializeTestConnectionWorker();
        }

        //the background worker that handles test connection
        //to be sure the UI does not stop while testing the connection
        private readonly System.ComponentModel.BackgroundWorker _testConnectionWorker = new System.ComponentModel.BackgroundWorker();
        private bool _isRunningTestConnection = false;

        private void InitializeTestConnectionWorker()
        {

            _testConnectionWorker.DoWork += testConnectionWorker_DoWork;
            _testConnectionWorker.RunWorkerCompleted += testConnectionWorker_RunWorkerCompleted;
        }

        /// <summary>
        /// Clears the running flag first; a success message appears only when DoWork set a result,
        /// which happens only after listing succeeded.
        /// </summary>
        void testConnectionWorker_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            //re-enable the test connection button
            _isRunningTestConnection = false;

            //show the error
            if (e.Error != null)
            {
                _dialogService.ShowMessage(e.Error.Message, "Error");
            }

            if (e.Result != null)
            {
                //everything worked
                _dialogService.ShowMessage("Connection Succeeded!", "Success!");
            }
        }

        /// <summary>
        /// Any() forces the container listing to actually run against the account. Exceptions are
        /// caught here, so e.Error stays null, Result stays null, and the failure message is shown
        /// through the dialog service from the worker thread.
        /// </summary>
        void testConnectionWorker_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            try
            {
                //list the containers to verify the credentials
                new AzureStorageConnection(this.AccountName, this.AccountKey)
                    .GetContainersList().Any();

                e.Result = "Success";
            }
            catch (Exception ex)
            {
                this._dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture, "Connection failed. Error was '{0}'", ex.Message), "Connection failed");
            }
        }

        private void LoadProperties(ConnectionManager connectionManager)
        {
            // An inner object of a different type leaves both fields at their empty defaults.
            var connMgr = connectionManager.InnerObject as AzureStorageConnectionManager;

            if (connMgr == null) { return; }

            // Fields are set directly rather than through the properties, so no change
            // notification is raised during construction.
            this._accountKey = connMgr.GetAccountKey();
            this._accountName = connMgr.AccountName;
        }

        public string AccountName
        {
            get
            {
                return this._accountName;
            }

            set
            {
                this._accountName = value;
                this.RaisePropertyChanged(() => this.AccountName);
            }
        }

        public string AccountKey
        {
            get
            {
                return this._accountKey;
            }

            set
            {
                this._accountKey = value;
                this.RaisePropertyChanged(() => this.AccountKey);
            }
        }

        private void TestConnection()
        {
            // The flag is set before the worker starts, which disables the command through its
            // CanExecute.
            _isRunningTestConnection = true;
            _testConnectionWorker.RunWorkerAsync();
        }

        public ICommand TestConnectionCommand { get; private set; }

        private bool IsRunningTestConnection()
        {
            return !_isRunningTestConnection;
        }

        public ICommand SaveCommand { get; private set; }

        /// <summary>
        /// Builds one message line per missing value, and an empty result means valid; for example,
        /// both fields blank give two lines.
        /// </summary>
        private string Validate()
        {
            string result = string.Empty;

            if (string.IsNullOrEmpty(this.AccountName))
            {
                result += "Please enter a value for the Account Name.\n";
            }

            if (string.IsNullOrEmpty(this.AccountKey))
            {
                result += "Please enter a value for the Account Key.\n"; ;
            }

            return result;

        }

        /// <summary>
        /// Validation runs first; the values are then written by property name onto the SSIS
        /// connection manager and RequestClose is raised, while any exception keeps the dialog open
        /// and shows the error.
        /// </summary>
        private void Save()
        {
            
            try
            {
                string validationResult = this.Validate();
                if (!string.IsNullOrEmpty(validationResult))
                {
                    this._dialogService.ShowMessage(validationResult, "Validation failed.");
                    return;
                }

                // Save configuration properties into SSIS.
                _connectionManager.Properties["AccountName"].SetValue(_connectionManager, this.AccountName);
                _connectionManager.Properties["AccountKey"].SetValue(_connectionManager, this.AccountKey);

                this.RequestClose();
            }
            catch (Exception ex)
            {
                this._dialogService.ShowMessage(ex.Message, "Could not save. Error occurred.");
            }
        }

        /// <summary>
        /// Created on first access of CloseCommand and reused afterwards.
        /// </summary>
        private RelayCommand _closeCommand;

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        public ICommand CloseCommand
        {
            get
            {
                return this._closeCommand
                    ?? (this._closeCommand = new RelayCommand(
                    () =>
                    {
                        this.Close();
                    },
                    () => 
                    { 
                        return this.CanClose(); 
                    }));
            }
        }       

        /// <summary>
        /// Checks for subscribers before invoking RequestClose; derived classes may override this.
        /// </summary>
        public virtual void Close()
        {
            if (this.RequestClose != null)
            {
                this.RequestClose();
            }
        }        
        
        /// <summary>
        /// Always true here, so closing is never blocked unless a derived class overrides it.
        /// </summary>
        public virtual bool CanClose()
        {
            return true;
        }
    }
}
