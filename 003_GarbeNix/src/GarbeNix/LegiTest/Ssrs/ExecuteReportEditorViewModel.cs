/*
 * Backs the editor for an action that runs a report on a report server. It copies the action's
 * settings into bindable properties and writes each edit of them straight back to the action.
 * Connect probes the typed address and up to two derived endpoint URLs on a background task, then
 * rewrites the address to the one that answered. It then loads the catalog under InitialFolder,
 * prunes it to folders that hold reports and reselects the saved report by path. Picking a report
 * fetches its parameters in the background and keeps values already entered for parameters of the
 * same name. Background results reach the bound state through Dispatch, IsBusy marks running work,
 * and UpdateParameters copies parameter values back onto the action.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Providers.Ssrs;
using GarbeNix.Common.Providers.Ssrs.Models;
using GarbeNix.Common.Providers.Ssrs.ReportServer2010WebService;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Sql.EventArguments;

namespace GarbeNix.LegiTest.Ssrs
{
    /// <summary>
    /// Editor view model whose public properties are bound by the view; most setters keep the
    /// wrapped action in step.
    /// </summary>
    public class ExecuteReportEditorViewModel : MessengerViewModel
    {
        /// <summary>
        /// The action being edited; setters and UpdateParameters write into it.
        /// </summary>
        private readonly ExecuteReportAction _action;
        /// <summary>
        /// Set by ConnectTask from the probe result and by Initialize once the saved path resolves;
        /// PopulateReportParameters refuses to run while it is false. It is written from background
        /// tasks.
        /// </summary>
        private bool _validReportServerConnection;

        /// <summary>
        /// Name announced whenever any parameter model reports a value change, through
        /// ParameterValueChanged.
        /// </summary>
        internal const string ParameterValuePropertyName = "ParameterValue";

        internal const string ReportServerAddressPropertyName = "ReportServerAddress";
        private string _reportServerAddress;

        internal const string InitialFolderPropertyName = "InitialFolder";
        private string _initialFolder;

        private const string ResourceKeyPropertyName = "ResourceKey";
        private string _resourceKey;

        internal const string UseNegotiatePropertyName = "UseNegotiate";
        private bool _useNegotiate;

        internal const string IsSharePointPropertyName = "IsSharePoint";
        private bool _isSharePoint;

        internal const string ParametersPropertyName = "Parameters";

        internal const string SelectedItemPropertyName = "SelectedItem";
        /// <summary>
        /// Raised by the SelectedItem setter, because SelectedItemText is an auto-property that
        /// raises nothing itself.
        /// </summary>
        internal const string SelectedItemTextPropertyName = "SelectedItemText";
        private SsrsCatalogItem _selectedItem;

        private bool _isBusy;

        private const string HasParametersPropertyName = "HasParameters";
        private bool _hasParameters;

        /// <summary>
        /// Fields are assigned directly instead of through the properties, so construction raises
        /// no change notifications and writes nothing back to the action.
        /// </summary>
        public ExecuteReportEditorViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ExecuteReportAction action)
            : base(token, dispatcher, dialogProvider)
        {
            if (action == null) throw new ArgumentNullException("action");
            _action = action;

            // The command is enabled only while the address holds non-whitespace text.
            ConnectCommand =
                new RelayCommand(
                    Connect,
                    () => !string.IsNullOrWhiteSpace(ReportServerAddress)
                );

            _reportServerAddress = _action.ReportServerAddress;
            _initialFolder = _action.InitialPath;
            _isSharePoint = _action.IsSharePoint;
            SelectedItemText = _action.ItemPath;
            _useNegotiate = _action.UseNegotiate;
            _resourceKey = _action.TargetResourceKey;

            // Each stored parameter becomes a model wired to ParameterValueChanged, so edits in
            // the view are announced under ParameterValuePropertyName.
            Parameters =
                new ObservableCollection<SsrsReportParameterModel>(
                    _action.ReportParameters.Select(x => new SsrsReportParameterModel(x, ParameterValueChanged)));

            _hasParameters = Parameters.Count > 0;

            // Stays empty until Connect loads a catalog tree.
            RootItems = new ObservableCollection<SsrsCatalogItem>();
        }

        /// <summary>
        /// Callback handed to every parameter model, whether built here or in
        /// PopulateReportParameters.
        /// </summary>
        private void ParameterValueChanged()
        {
            RaisePropertyChanged(ParameterValuePropertyName); 
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exception is marshalled.")]
        public void Initialize()
        {
            if (!string.IsNullOrWhiteSpace(_action.ItemPath))
            {
                IsBusy = true;
                Task.Factory.StartNew(
                    () =>
                    {
                        try
                        {
                            SsrsCatalogItem item;
                            try
                            {
                                using (var ws = new SsrsWebService2010(new Uri(ReportServerAddress), UseNegotiate))
                                {
                                    item = ws.ProcessPath(_action.ItemPath);
                                }
                            }
                            catch (Exception exc)
                            {
                                Dispatch(() => DialogProvider.ShowException(exc, "Loading parameters", true, null));
                                // Returning here still runs the outer finally, so IsBusy is
                                // cleared even after a failure.
                                return;
                            }

                            if (item != null)
                            {
                                // Must be set before PopulateReportParameters, whose guard
                                // requires it.
                                _validReportServerConnection = true;
                                PopulateReportParameters(item);
                            }
                        }
                        finally
                        {
                            Dispatch(() =>
                            {
                                IsBusy = false;
                            });
                        }
                    }
                    );
            }
        }

        private Tuple<Uri, bool, string> TestServer(string reportServerAddress)
        {
            if (string.IsNullOrWhiteSpace(reportServerAddress))
            {
                return new Tuple<Uri, bool, string>(null, false, "The web service URL is not valid.");
            }

            // The check also accepts "https" addresses, since they start with "http". Only leading
            // whitespace is removed.
            if (!reportServerAddress.TrimStart().StartsWith("http", StringComparison.OrdinalIgnoreCase))
            {
                reportServerAddress = "http://" + reportServerAddress.TrimStart();
            }

            Uri uri;
            try
            {
                uri = new Uri(reportServerAddress);
            }
            catch (UriFormatException)
            {
                uri = null;
            }

            if (uri == null)
            {
                return new Tuple<Uri, bool, string>(null, false, "The web service URL is not valid.");
            }

            var attempts = new List<Tuple<string, string>>();

            var updatedUri = uri;
            var resultEventArgs = TestServer(uri, attempts, ref updatedUri);
            if (resultEventArgs != null)
            {
                // Success needs both a cleared error flag and an empty error message.
                var result = !resultEventArgs.IsErrorPresent && string.IsNullOrWhiteSpace(resultEventArgs.ErrorMessage);

                var sb = new StringBuilder();
                foreach (var attempt in attempts)
                {
                    // Each attempt already ends with a line break, so this extra one leaves a
                    // blank line between attempts. Item3 can list failed attempts even when a
                    // later URL succeeded.
                    if (sb.Length > 0) sb.AppendLine();
                    sb.Append("Attempted: ").AppendLine(attempt.Item1);
                    sb.Append("Error: ").AppendLine(attempt.Item2);
                }

                return new Tuple<Uri, bool, string>(result ? updatedUri : uri, result, sb.ToString());
            }

            return
                new Tuple<Uri, bool, string>(uri,
                                             false,
                                             "A response wasn't returned from the server.  Please ensure that the URL is valid and that you have permissions to access the server.");
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Necessary for connection errors")]
        private WebServiceResultEventArgs TestServer(Uri serverUri, ICollection<Tuple<string, string>> attempts, ref Uri updatedUri)
        {

            WebServiceResultEventArgs resultEventArgs;
            try
            {
                // Thrown exceptions are turned into error results below, so they feed the same
                // fallback logic as reported errors.
                resultEventArgs = SsrsWebService2010.TestWebserverConnection(serverUri);
            }
            catch (Exception exc)
            {
                resultEventArgs = new WebServiceResultEventArgs
                {
                    ErrorMessage = exc.Message,
                    ExceptionMessage = exc.Message,
                    IsErrorPresent = true
                };
            }


            if (resultEventArgs != null && resultEventArgs.IsErrorPresent && !string.IsNullOrWhiteSpace(resultEventArgs.ErrorMessage))
            {
                // At this point updatedUri still equals serverUri, so the first failure is
                // recorded under the address as given.
                attempts.Add(new Tuple<string, string>(updatedUri.OriginalString, resultEventArgs.ErrorMessage));
            }

            if (resultEventArgs != null && resultEventArgs.IsErrorPresent && !string.IsNullOrWhiteSpace(resultEventArgs.ExceptionMessage))
            {
                // An error with a message but no exception text stops the chain here, and the
                // first result is returned.
                updatedUri = TestUpdatedUri(serverUri, updatedUri, ref resultEventArgs);
                var attemptedUri = updatedUri;

                if (resultEventArgs != null && resultEventArgs.IsErrorPresent && !string.IsNullOrWhiteSpace(resultEventArgs.ErrorMessage))
                {
                    if (!attempts.Any(x => string.Equals(x.Item1, attemptedUri.OriginalString, StringComparison.OrdinalIgnoreCase)))
                    {
                        attempts.Add(new Tuple<string, string>(attemptedUri.OriginalString, resultEventArgs.ErrorMessage));
                    }
                }
            }

            if (resultEventArgs != null && resultEventArgs.IsErrorPresent && !string.IsNullOrWhiteSpace(resultEventArgs.ExceptionMessage))
            {
                // The IsSharePoint property picks the virtual directory used in the appended path.
                updatedUri = TestFullyQualifiedUri(serverUri, updatedUri, IsSharePoint, ref resultEventArgs);
                var attemptedUri = updatedUri;

                if (resultEventArgs != null && resultEventArgs.IsErrorPresent && !string.IsNullOrWhiteSpace(resultEventArgs.ErrorMessage))
                {
                    if (!attempts.Any(x => string.Equals(x.Item1, attemptedUri.OriginalString, StringComparison.OrdinalIgnoreCase)))
                    {
                        attempts.Add(new Tuple<string, string>(attemptedUri.OriginalString, resultEventArgs.ErrorMessage));
                    }
                }
            }

            return resultEventArgs;
        }

        [SuppressMessage("Microsoft.Design",
            "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Catching connection exceptions")]
        private static Uri TestFullyQualifiedUri(Uri serverUri, Uri updatedUri, bool isSharePoint,
           ref WebServiceResultEventArgs resultEventArgs)
        {
            var path = serverUri.ToString().Trim().Replace('\\', '/').TrimEnd('/');

            // An address already naming an .asmx endpoint, in any case, is not extended.
            if (!path.EndsWith(".ASMX", StringComparison.OrdinalIgnoreCase))
            {
                if (isSharePoint)
                {
                    path += "/_vti_bin/ReportServer/ReportService2010.asmx";
                }
                else
                {
                    path += "/ReportServer/ReportService2010.asmx";
                }
            }

            if (!path.StartsWith("http", StringComparison.OrdinalIgnoreCase))
            {
                path = "http://" + path;
            }

            // If the built path equals the address as typed, ignoring case, no test is made and
            // both updatedUri and resultEventArgs come back unchanged.
            if (!string.Equals(serverUri.OriginalString, path, StringComparison.OrdinalIgnoreCase))
            {
                try
                {
                    updatedUri = new Uri(path);
                    resultEventArgs = SsrsWebService2010.TestWebserverConnection(updatedUri);
                }
                catch (Exception exc)
                {
                    resultEventArgs = new WebServiceResultEventArgs()
                                          {
                                              ErrorMessage = exc.Message,
                                              ExceptionMessage = exc.Message,
                                              IsErrorPresent = true
                                          };
                }
            }

            return updatedUri;
        }

        [SuppressMessage("Microsoft.Design",
            "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Catching connection exceptions")]
        private static Uri TestUpdatedUri(Uri serverUri, Uri updatedUri, ref WebServiceResultEventArgs resultEventArgs)
        {
            var path = serverUri.ToString();

            if (!path.EndsWith(".ASMX", StringComparison.OrdinalIgnoreCase))
            {
                path = path.TrimEnd('/') + "/ReportService2010.asmx";

                try
                {
                    updatedUri = new Uri(path);
                    resultEventArgs = SsrsWebService2010.TestWebserverConnection(updatedUri);
                }
                catch (Exception exc)
                {
                    resultEventArgs = new WebServiceResultEventArgs()
                                          {
                                              ErrorMessage = exc.Message,
                                              ExceptionMessage = exc.Message,
                                              IsErrorPresent = true
                                          };
                }
            }

            return updatedUri;
        }

        /// <summary>
        /// Runs on the calling thread. The tree is cleared and the folder defaulted before the
        /// background task starts. Setting InitialFolder through the property also stores "/" on
        /// the action.
        /// </summary>
        private void Connect()
        {
            IsBusy = true;
            RootItems.Clear();

            if (string.IsNullOrWhiteSpace(InitialFolder))
            {
                InitialFolder = "/";
            }

            Task.Factory.StartNew(ConnectTask);
        }

        /// <summary>
        /// Invoked on the dispatcher after every connect attempt, whether it succeeded or failed.
        /// </summary>
        public Action OnConnectComplete { get; set; }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Error is marshalled.")]
        private void ConnectTask()
        {
            try
            {
                var result = TestServer(ReportServerAddress);
                _validReportServerConnection = result.Item2;
                if (!result.Item2)
                {
                    Dispatch(() => DialogProvider.ShowError("Could not connect to the SSRS server", result.Item3));
                    // The finally block still clears IsBusy and calls OnConnectComplete after this
                    // early return.
                    return;
                }

                // Stores the URL that answered, which can be a derived .asmx endpoint, into the
                // address and so into the action.
                Dispatch(() => ReportServerAddress = result.Item1.ToString());

                SsrsCatalogItem item;
                // Uses result.Item1 directly instead of waiting for the dispatched address update.
                using (var ws = new SsrsWebService2010(result.Item1, UseNegotiate))
                {
                    item = ws.ProcessPath(InitialFolder);
                }

                if (item == null)
                {
                    Dispatch(
                        () =>
                        DialogProvider.ShowError("Could not load the selected path", "Check to ensure that the initial folder is valid and you have permissions to access the server."));
                    return;
                }

                // Pruning happens before the tree is published, so the view only ever sees the
                // trimmed tree.
                TrimItemTree(item, null);
                Dispatch(() => RootItems.Add(item));
                // Matches the saved report path case-insensitively. Setting SelectedItem can start
                // a parameter load. If nothing matches and a selection already existed, the setter
                // clears the saved path.
                Dispatch(() => SelectedItem = item.Flatten().FirstOrDefault(x => x != null && string.Equals(x.Path, SelectedItemText, StringComparison.OrdinalIgnoreCase)));
            }
            catch (Exception exc)
            {
                Dispatch(() => DialogProvider.ShowException(exc, "Loading items", true, null));
            }
            finally
            {
                Dispatch(() =>
                {
                    IsBusy = false;

                    OnConnectComplete.Raise();
                });
            }
        }

        /// <summary>
        /// Post-order pruning: children are trimmed first, so a folder left with no children is
        /// then removed from its parent. Example: folder A holds a data source and folder B with
        /// only an image; the image, B, the data source and then A are all removed. The top item,
        /// which has no parent, is never removed.
        /// </summary>
        private static void TrimItemTree(SsrsCatalogItem item, SsrsCatalogItem parent)
        {
            switch (item.ItemType)
            {
                case SsrsItemType.Folder:
                case SsrsItemType.Root:
                    // Iterates over a copy because children remove themselves from item during the
                    // loop.
                    foreach (var child in item.ToList())
                    {
                        TrimItemTree(child, item);
                    }

                    if (!item.Any() && parent != null)
                    {
                        parent.Remove(item);
                    }

                    break;
                case SsrsItemType.DataSource:
                case SsrsItemType.Image:
                case SsrsItemType.Model:
                case SsrsItemType.Resource:
                case SsrsItemType.Text:
                case SsrsItemType.Unknown:
                    if (parent != null)
                    {
                        parent.Remove(item);
                    }
                    break;
                // Reports are the only leaves kept.
                case SsrsItemType.Report:
                    break;
            }
        }

        /// <summary>
        /// When true, selecting a report does not fetch parameters, and a caller can run the public
        /// PopulateReportParameters overload instead.
        /// </summary>
        public bool SuppressAutomaticParameterLoading { get; set; }

        /// <summary>
        /// Reset at the start of each load and set only after a successful load, on the dispatcher.
        /// </summary>
        public bool ParametersLoaded { get; private set; }

        /// <summary>
        /// Invoked on the dispatcher after a load finishes or its web call fails.
        /// </summary>
        public Action OnParameterLoadingComplete { get; set; }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exception is marshalled.")]
        private void PopulateReportParameters(SsrsCatalogItem report)
        {
            ParametersLoaded = false;
            if (report.ItemType != SsrsItemType.Report)
            {
                throw new ArgumentException("Can only retrieve parameters for a report.", "report");
            }

            if (!_validReportServerConnection)
            {
                throw new InvalidOperationException(
                    "Must have a valid connection to a report server to retrieve parameter info.");
            }

            IList<ItemParameter> parameters;
            try
            {
                using (var ws = new SsrsWebService2010(new Uri(ReportServerAddress), UseNegotiate))
                {
                    parameters = ws.RetrieveItemParameters(report, true).ToList();
                }

            }
            catch (Exception exc)
            {
                // On failure, the existing Parameters collection and HasParameters are left as
                // they were.
                Dispatch(() =>
                {
                    DialogProvider.ShowException(exc, "Loading parameters", true, null);
                    IsBusy = false;
                    OnParameterLoadingComplete.Raise();
                });
                return;
            }

            Dispatch(
                () =>
                {
                    // Models are built and the bound collection swapped inside the dispatched
                    // action, so Parameters only changes there.
                    var updatedParameters =
                    parameters.Select(x => new SsrsReportParameterModel(x, ParameterValueChanged)).ToList();

                    foreach (var parameter in updatedParameters)
                    {
                        // Names match by ordinal, case-sensitive comparison. Example: if "Region"
                        // held ["West"] before the reload, the new "Region" model takes ["West"]
                        // instead of the server's values. Parameters the report no longer has are
                        // dropped, and new ones keep the server's values.
                        var existing = Parameters.FirstOrDefault(item => string.Equals(item.Name, parameter.Name, StringComparison.Ordinal));
                        if (existing != null)
                        {
                            parameter.Values.Clear();
                            existing.Values.Each(parameter.Values.Add);
                        }
                    }

                    // The collection instance is kept, so existing bindings stay attached while
                    // its contents are replaced.
                    Parameters.Clear();
                    updatedParameters.Each(Parameters.Add);

                    HasParameters = Parameters.Count > 0;

                    IsBusy = false;
                    ParametersLoaded = true;

                    OnParameterLoadingComplete.Raise();
                });
        }

        /// <summary>
        /// Like the settings properties below, it ignores an identical value, writes a new value
        /// through to the action and raises a change notification. String comparison here is
        /// ordinal and case-sensitive.
        /// </summary>
        public string ReportServerAddress
        {
            get { return _reportServerAddress; }
            set
            {
                if (_reportServerAddress == value)
                {
                    return;
                }
                _reportServerAddress = value;
                _action.ReportServerAddress = value;

                RaisePropertyChanged(ReportServerAddressPropertyName);
            }
        }

        public string InitialFolder
        {
            get { return _initialFolder; }
            set
            {
                if (_initialFolder == value)
                {
                    return;
                }
                _initialFolder = value;
                _action.InitialPath = value;

                RaisePropertyChanged(InitialFolderPropertyName);
            }
        }

        public string ResourceKey
        {
            get { return _resourceKey; }
            set
            {
                if (_resourceKey == value)
                {
                    return;
                }
                _resourceKey = value;
                _action.TargetResourceKey = value;

                RaisePropertyChanged(ResourceKeyPropertyName);
            }
        }

        public bool UseNegotiate
        {
            get { return _useNegotiate; }
            set
            {
                if (_useNegotiate == value)
                {
                    return;
                }
                _useNegotiate = value;
                _action.UseNegotiate = value;

                RaisePropertyChanged(UseNegotiatePropertyName);
            }
        }

        public bool IsSharePoint
        {
            get { return _isSharePoint; }
            set
            {
                if (_isSharePoint == value)
                {
                    return;
                }
                _isSharePoint = value;
                _action.IsSharePoint = value;

                RaisePropertyChanged(IsSharePointPropertyName);
            }
        }

        /// <summary>
        /// Only the contents change after construction; PopulateReportParameters refills the same
        /// instance.
        /// </summary>
        public ObservableCollection<SsrsReportParameterModel> Parameters { get; private set; } 

        [SuppressMessage(
            "Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly",
            Justification = "Required for binding.")]
        public SsrsCatalogItem SelectedItem
        {
            // The setter stores the selection, writes the report path to the action, optionally
            // starts a parameter load, then raises notifications for both selection properties.
            get { return _selectedItem; }
            set
            {
                if (_selectedItem == value)
                {
                    return;
                }

                _selectedItem = value;

                // Only a report yields a path; selecting a folder or clearing the selection stores
                // an empty path on the action.
                var itemPath = _selectedItem != null && _selectedItem.ItemType == SsrsItemType.Report
                                   ? _selectedItem.Path
                                   : string.Empty;

                // The chained assignment gives the display text and the action's ItemPath the same
                // value.
                SelectedItemText = _action.ItemPath = itemPath;

                if (_selectedItem != null && _selectedItem.ItemType == SsrsItemType.Report && !SuppressAutomaticParameterLoading)
                {
                    PopulateReportParameters();
                }

                RaisePropertyChanged(SelectedItemPropertyName);
                RaisePropertyChanged(SelectedItemTextPropertyName);
            }
        }

        /// <summary>
        /// The task reads _selectedItem when it runs, not at the moment of this call.
        /// </summary>
        public void PopulateReportParameters()
        {
            IsBusy = true;
            Task.Factory.StartNew(() => PopulateReportParameters(_selectedItem));
        }

        public ObservableCollection<SsrsCatalogItem> RootItems { get; private set; } 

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

        public RelayCommand ConnectCommand { get; private set; }

        /// <summary>
        /// The private setter raises nothing; the SelectedItem setter announces changes to it.
        /// </summary>
        public string SelectedItemText { get; private set; }

        public bool HasParameters
        {
            get { return _hasParameters; }
            set
            {
                if (_hasParameters == value)
                {
                    return;
                }
                _hasParameters = value;
                RaisePropertyChanged(HasParametersPropertyName);
            }
        }

        /// <summary>
        /// Parameter edits reach the action only through this call. The action's list is cleared
        /// and rebuilt from Parameters in its current order, so parameters dropped by a reload
        /// disappear from the action as well.
        /// </summary>
        public void UpdateParameters()
        {
            _action.ReportParameters.Clear();

            foreach (var parameter in Parameters)
            {
                _action.ReportParameters.Add(
                    new SsrsReportParameter(
                        parameter.Name,
                        parameter.Values 
                        ));
            }
        }
    }
}
