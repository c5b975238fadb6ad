using System;
using System.Windows.Input;

using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;

using GarbeNix.Common.Providers.Ssrs.Messages;

namespace GarbeNix.Common.Providers.Ssrs.ViewModels
{
    /// <summary>
    /// View model for database settings launcher.
    /// </summary>
    public class DatabaseSettingsLauncherViewModel : ViewModelBase
    {
        private String _selectedDatabasePath;

        /// <summary>
        /// Initializes a new instance of the <see cref="DatabaseSettingsLauncherViewModel"/> class.
        /// </summary>
        public DatabaseSettingsLauncherViewModel()
        {
            RefreshCommand = new RelayCommand(OnRefresh);
            ShowApplicationSettingsCommand = new RelayCommand(ShowApplicationSettings);
            ShowDatabaseSettingsCommand = new RelayCommand(ShowDatabaseSettings);

            // Registered without a token, so this receives only untokened ConnectToServerMessage
            // sends and not the InstanceId-scoped one sent when connecting.
            Messenger.Default.Register<ConnectToServerMessage>(this, OnDatabaseSelectionChanged);
        }

        /// <summary>
        /// Gets the selected database path.
        /// </summary>
        /// <value>
        /// The selected database path.
        /// </value>
        public String SelectedDatabasePath
        {
            get
            {
                return _selectedDatabasePath;
            }

            private set
            {
                if (_selectedDatabasePath == value)
                {
                    return;
                }

                _selectedDatabasePath = value;
                RaisePropertyChanged("SelectedDatabasePath");
            }
        }

        /// <summary>
        /// Gets the refresh command.
        /// </summary>
        /// <value>
        /// The refresh command.
        /// </value>
        public ICommand RefreshCommand { get; private set; }

        /// <summary>
        /// Gets the show application settings command.
        /// </summary>
        /// <value>
        /// The show application settings command.
        /// </value>
        public ICommand ShowApplicationSettingsCommand { get; private set; }

        /// <summary>
        /// Gets the show database settings command.
        /// </summary>
        /// <value>
        /// The show database settings command.
        /// </value>
        public ICommand ShowDatabaseSettingsCommand { get; private set; }

        private void OnDatabaseSelectionChanged(ConnectToServerMessage connectToServerMessage)
        {
            if (connectToServerMessage == null)
            {
                // A null message is treated as a programming error rather than clearing the
                // displayed path.
                throw new ArgumentNullException("connectToServerMessage");
            }

            SelectedDatabasePath = connectToServerMessage.BuildFullDatabaseInfo();
        }

        private void OnRefresh()
        {
            // Sent to every untokened listener; the flag asks for the report database to be
            // refreshed.
            Messenger.Default.Send(new RefreshMessage { IsDatabaseRefreshRequested = true });
        }

        private void ShowApplicationSettings()
        {
            Messenger.Default.Send(new ApplicationSettingsMessage { ControlState = Enums.ControlState.Opening });
        }

        private void ShowDatabaseSettings()
        {
            Messenger.Default.Send(new DatabaseConnectionExplorerMessage());
        }
    }
}
