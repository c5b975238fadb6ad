/*
 * Backs the setup view: the user enters a host address, a connection test runs on a background
 * task, and on success the tested URIs go into the shared configuration, which is saved before a
 * message switches to the search view. Failures fill ErrorMessages and set ConnectionFailed, and
 * TestingConnection is true while a test runs. The constructor seeds HostUri and the keep-filter
 * flag from the saved file when one exists. Changing KeepSearchFilterIfNoResultsMatch saves the
 * shared configuration at once, independent of any test.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Helper;
using GarbeNix.DocxPressConnector.Helper;
using GarbeNix.DocxPressConnector.Messages;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.DocxPressConnector.ViewModels
{
    internal class SetupControlViewModel : MessengerViewModel
    {
        #region HostUri

        private const string HostUriPropertyName = "HostUri";
        private string _hostUri;

        #endregion HostUri

        #region KeepSearchFilterIfNoResultsMatch

        private const string KeepSearchFilterIfNoResultsMatchPropertyName = "KeepSearchFilterIfNoResultsMatch";
        private bool _keepSearchFilterIfNoResultsMatch;

        #endregion KeepSearchFilterIfNoResultsMatch

        #region ConnectionFailed

        private const string ConnectionFailedPropertyName = "ConnectionFailed";
        private bool _connectionFailed;

        #endregion ConnectionFailed

        #region TestingConnection

        private const string TestingConnectionPropertyName = "TestingConnection";
        private bool _testingConnection;

        #endregion TestingConnection

        public SetupControlViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, Boolean setupMode)
            : base(token, dispatcher, dialogProvider)
        {
            this.SetupMode = setupMode;

            // The test command is enabled only while HostUri is non-empty; the HostUri setter
            // raises CanExecuteChanged so the command follows typing.
            this.TestConnectionCommand = new RelayCommand(this.TestConnection, () => !String.IsNullOrEmpty(this.HostUri));
            this.BackCommand = new RelayCommand(this.Back);

            this.ErrorMessages = new ObservableCollection<String>();

            #region Initialize property values

            // Without a saved file HostUri stays null, which also keeps the test command disabled.
            if (ConnectorConfigurationProvider.HasConfiguration)
            {
                var configuration = ConnectorConfigurationProvider.GetConfiguration();

                if (configuration != null)
                {
                    this.HostUri = configuration.HostUri?.OriginalString ?? String.Empty;
                    // Assigning the field rather than the property avoids saving the configuration
                    // during construction.
                    this._keepSearchFilterIfNoResultsMatch = configuration.KeepSearchFilterIfNoResultsMatch;
                }
            }

            #endregion Initialize property values
        }

        #region Back

        private void Back()
        {
            // Builds the search view from the shared configuration, which holds only URIs from an
            // earlier successful test, not HostUri edits made here since.
            this.SendMessage(new ViewChanged(() => new Views.SearchControl(this.Token, ConnectorConfigurationProvider.GetConfiguration())));
        }

        public RelayCommand BackCommand { get; private set; }

        #endregion Back

        public Boolean SetupMode { get; private set; } = false;

        #region TestConnection

        private void TestConnection()
        {
            // Copied before starting so the background test uses the value at click time even if
            // the user keeps typing.
            var hostUri = this.HostUri;

            // Stale errors and the failed flag from a previous attempt are cleared before the new
            // test starts.
            this.TestingConnection = true;
            this.ConnectionFailed = false;
            this.ErrorMessages.Clear();

            // The continuation is scheduled on the synchronization context current when
            // TestConnection runs, so property and collection updates happen on that thread.
            Task
                .Factory
                .StartNew(() => ConnectionTester.TestConnection(hostUri))
                .ContinueWith(this.ApplyConnectionResult, TaskScheduler.FromCurrentSynchronizationContext());
        }

        private void ApplyConnectionResult(Task<ConnectionTestResult> task)
        {
            // Cleared first so the busy state ends whether the result or an exception is handled
            // below.
            this.TestingConnection = false;

            try
            {
                // Reading Result on a faulted task throws an AggregateException, which the catch
                // below turns into messages.
                if (task.Result.IsValid)
                {
                    var taskConfig = task.Result.Configuration;
                    // Values are copied into the shared instance rather than replacing it, so its
                    // other flags survive and are saved along with the new URIs.
                    var liveConfig = ConnectorConfigurationProvider.GetConfiguration();

                    liveConfig.HostUri = taskConfig.HostUri;
                    liveConfig.DataServicesUri = taskConfig.DataServicesUri;
                    liveConfig.KeepSearchFilterIfNoResultsMatch = this._keepSearchFilterIfNoResultsMatch;

                    // Saving is queued on the thread pool; the view switch below doesn't wait for
                    // the file write.
                    ConnectorConfigurationProvider.SaveConfiguration();

                    this.SendMessage(new ViewChanged(() => new Views.SearchControl(this.Token, liveConfig)));
                }
                else
                {
                    task.Result.ErrorMessages.Each(this.ErrorMessages.Add);
                    this.ConnectionFailed = true;
                }
            }
            catch (AggregateException ae)
            {
                // Each inner exception's message is listed, so a failure thrown out of the test
                // task still reaches the user.
                ae.InnerExceptions.Select(x => x.Message).Each(this.ErrorMessages.Add);
                this.ConnectionFailed = true;
            }
        }

        public RelayCommand TestConnectionCommand { get; }

        public ObservableCollection<String> ErrorMessages { get; }

        #endregion TestConnection

        public String HostUri
        {
            get { return this._hostUri; }
            set
            {
                if (this._hostUri == value)
                {
                    return;
                }

                this._hostUri = value;

                this.RaisePropertyChanged(HostUriPropertyName);
                // Re-evaluates the test command's enabled state, which depends on HostUri being
                // non-empty.
                this.TestConnectionCommand.RaiseCanExecuteChanged();
            }
        }

        public bool KeepSearchFilterIfNoResultsMatch
        {
            get { return this._keepSearchFilterIfNoResultsMatch; }
            set
            {
                if (this._keepSearchFilterIfNoResultsMatch == value)
                {
                    return;
                }

                this._keepSearchFilterIfNoResultsMatch = value;

                // Writes through to the shared configuration and saves at once, so the choice
                // persists even without a new connection test.
                ConnectorConfigurationProvider.GetConfiguration().KeepSearchFilterIfNoResultsMatch = this._keepSearchFilterIfNoResultsMatch;
                ConnectorConfigurationProvider.SaveConfiguration();

                this.RaisePropertyChanged(KeepSearchFilterIfNoResultsMatchPropertyName);
            }
        }

        public Boolean ConnectionFailed
        {
            get { return this._connectionFailed; }
            set
            {
                if (this._connectionFailed == value)
                {
                    return;
                }

                this._connectionFailed = value;

                this.RaisePropertyChanged(ConnectionFailedPropertyName);
            }
        }

        public Boolean TestingConnection
        {
            get { return this._testingConnection; }
            set
            {
                if (this._testingConnection == value)
                {
                    return;
                }

                this._testingConnection = value;

                this.RaisePropertyChanged(TestingConnectionPropertyName);
            }
        }
    }
}
