/*
 * Lets the user choose an SSRS location as a single file, a folder, or a report server web service
 * with a default or user-specified path. Each location kind keeps its own Location object, created
 * lazily by OnTypeChecked. The view model's own PropertyChanged handler copies edits of the bound
 * properties into the active object. Callers prefill it through InitializeFromLocation, which
 * sends messenger messages scoped to an instance id. They request validation with
 * ValidateSsrsLocationMessage. Web locations are then probed on a background task, trying the
 * entered URL and then two ReportService2010.asmx variants. The outcome returns on the UI thread
 * through the message callback.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Threading.Tasks;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Providers.Ssrs.Properties;
using GarbeNix.UI.Sql.Enums;
using GarbeNix.UI.Sql.ViewModels;
using GarbeNix.Common.ResourceLocations;
using GarbeNix.UI.Sql.EventArguments;

namespace GarbeNix.Common.Providers.Ssrs.Editor
{
    public class SelectSsrsLocationViewModel : AlsavioViewModelBase
    {
        #region Fields

        /// <summary>
        /// The active location kind. It decides which Location object SsrsLocation returns and
        /// which edits OnPropertyChanged copies through.
        /// </summary>
        private SsrsLocationType _currentSelectedType;
        private string _fileSystemLocation;
        private string _folderPathLocation;
        /// <summary>
        /// Three validation flags. Failed and successful are both false until a test finishes, and
        /// a change of WebServiceLocation clears them again.
        /// </summary>
        private bool _isWebServiceValidationBusy;
        private bool _isWebServiceValidationFailed;
        private bool _isWebServiceValidationSuccessful;
        private Uri _webServiceLocation;
        private string _webServicePassword;
        private string _webServicePath;
        private string _webServiceUserName;
        private string _webServiceValidationMessage;
        private bool _dialogButtonsAvailable;

        #endregion Fields

        #region Constructor

        public SelectSsrsLocationViewModel()
        {
            TypeCheckedCommand = new RelayCommand<SsrsLocationType>(OnTypeChecked);
            // CanExecute is false while a test runs, so the button cannot start a second
            // TestServer task on top of a running one.
            ValidateWebServiceCommand = new RelayCommand(() => OnValidateWebService(), () => IsWebServiceValidationBusy == false);
            // InstanceId is the messenger token. Only messages sent with this instance's id, as
            // InitializeFromLocation does with its instanceId argument, reach these handlers, so
            // several instances do not react to each other's messages.
            Messenger.Default.Register<SsrsFileLocationSelectedMessage>(this, InstanceId, SsrsFileLocationSelected);
            Messenger.Default.Register<SsrsDirectoryLocationSelectedMessage>(this, InstanceId, SsrsDirectoryLocationSelected);
            Messenger.Default.Register<SsrsWebLocationSelectedMessage>(this, InstanceId, SsrsWebLocationSelected);
            Messenger.Default.Register<ValidateSsrsLocationMessage>(this, InstanceId, ValidateSsrsLocation);

            // The view model subscribes to its own change notifications; OnPropertyChanged turns
            // them into writes on the active Location object.
            PropertyChanged += OnPropertyChanged;
        }

        #endregion Constructor

        #region Public Member(s)

        #region Public Property(s)

        [Localizable(false)]
        public bool DialogButtonsAvailable
        {
            get
            {
                return _dialogButtonsAvailable;
            }
            set
            {
                if (_dialogButtonsAvailable == value)
                {
                    return;
                }

                _dialogButtonsAvailable = value;
                RaisePropertyChanged("DialogButtonsAvailable");
            }
        }

        /// <summary>
        /// Gets or sets the filtering available.
        /// </summary>
        /// <value>The filtering available.</value>
        [Localizable(false)]
        public bool FilteringAvailable
        {
            get
            {
                return _filteringAvailable;
            }
            set
            {
                if (_filteringAvailable == value)
                {
                    return;
                }

                _filteringAvailable = value;
                RaisePropertyChanged("FilteringAvailable");
            }
        }

        /// <summary>
        /// Starts as true, unlike the other flags.
        /// </summary>
        private bool _filteringAvailable = true;

        [Localizable(false)]
        public SsrsLocationType CurrentSelectedType
        {
            get
            {
                return _currentSelectedType;
            }
            set
            {
                if (_currentSelectedType == value)
                {
                    return;
                }

                _currentSelectedType = value;
                RaisePropertyChanged("CurrentSelectedType");
            }
        }

        /// <summary>
        /// FileLocation and FolderLocation are the same Location type created the same way. Only
        /// CurrentSelectedType decides which of them is edited and returned.
        /// </summary>
        public FileLocation FileLocation { get; private set; }

        public string FileSystemLocation
        {
            get
            {
                return _fileSystemLocation;
            }
            set
            {
                if (_fileSystemLocation == value)
                {
                    return;
                }

                _fileSystemLocation = value;
                RaisePropertyChanged("FileSystemLocation");
            }
        }

        public FileLocation FolderLocation { get; private set; }

        public string FolderPathLocation
        {
            get
            {
                return _folderPathLocation;
            }
            set
            {
                if (_folderPathLocation == value)
                {
                    return;
                }

                _folderPathLocation = value;
                RaisePropertyChanged("FolderPathLocation");
            }
        }

        [Localizable(false)]
        public bool IsWebServiceValidationBusy
        {
            get { return _isWebServiceValidationBusy; }
            private set
            {
                if (_isWebServiceValidationBusy == value)
                {
                    return;
                }

                _isWebServiceValidationBusy = value;
                RaisePropertyChanged("IsWebServiceValidationBusy");
            }
        }

        [Localizable(false)]
        public bool IsWebServiceValidationFailed
        {
            get { return _isWebServiceValidationFailed; }
            private set
            {
                if (_isWebServiceValidationFailed == value)
                {
                    return;
                }

                _isWebServiceValidationFailed = value;
                RaisePropertyChanged("IsWebServiceValidationFailed");
            }
        }

        [Localizable(false)]
        public bool IsWebServiceValidationSuccessful
        {
            get { return _isWebServiceValidationSuccessful; }
            set
            {
                if (_isWebServiceValidationSuccessful == value)
                {
                    return;
                }

                _isWebServiceValidationSuccessful = value;
                RaisePropertyChanged("IsWebServiceValidationSuccessful");
            }
        }

        /// <summary>
        /// Returns the object for the active kind, or null for any other kind. Each object is also
        /// null until its kind has been chosen once through OnTypeChecked.
        /// </summary>
        public Location SsrsLocation
        {
            get
            {
                switch (CurrentSelectedType)
                {
                    case SsrsLocationType.File:
                        return FileLocation;
                    case SsrsLocationType.Folder:
                        return FolderLocation;
                    case SsrsLocationType.WebServerDefaultPath:
                    case SsrsLocationType.WebServerUserSpecifiedPath:
                        // A null or whitespace web path is normalized to an empty string on the
                        // stored WebLocation each time this getter runs.
                        if (WebLocation != null && String.IsNullOrWhiteSpace(WebLocation.Path))
                        {
                            WebLocation.Path = String.Empty;
                        }
                        return WebLocation;
                    default:
                        return null;
                }
            }
        }

        public string Test { get; set; }

        public RelayCommand<SsrsLocationType> TypeCheckedCommand { get; private set; }

        public RelayCommand ValidateWebServiceCommand { get; private set; }

        public WebLocation WebLocation { get; private set; }

        /// <summary>
        /// Changing this clears the validation flags through OnPropertyChanged. After a successful
        /// test it may be replaced by the corrected URL that actually answered.
        /// </summary>
        public Uri WebServiceLocation
        {
            get { return _webServiceLocation; }
            set
            {
                if (_webServiceLocation == value)
                {
                    return;
                }

                _webServiceLocation = value;
                RaisePropertyChanged("WebServiceLocation");
            }
        }

        public string WebServicePassword
        {
            get { return _webServicePassword; }
            set
            {
                if (_webServicePassword == value)
                {
                    return;
                }

                _webServicePassword = value;
                RaisePropertyChanged("WebServicePassword");
            }
        }

        public string WebServicePath
        {
            get { return _webServicePath; }
            set
            {
                if (_webServicePath == value)
                {
                    return;
                }

                _webServicePath = value;
                RaisePropertyChanged("WebServicePath");
            }
        }

        public string WebServiceUserName
        {
            get { return _webServiceUserName; }
            set
            {
                if (_webServiceUserName == value)
                {
                    return;
                }

                _webServiceUserName = value;
                RaisePropertyChanged("WebServiceUserName");
            }
        }

        [Localizable(false)]
        public string WebServiceValidationMessage
        {
            get { return _webServiceValidationMessage; }
            private set
            {
                if (_webServiceValidationMessage == value)
                {
                    return;
                }

                _webServiceValidationMessage = value;
                RaisePropertyChanged("WebServiceValidationMessage");
            }
        }

        #endregion Public Property(s)

        #region Public Method(s)

        /// <summary>
        /// Routes a stored location through the messenger to the instance with the given id. A
        /// WebLocation goes as a web message. A FileLocation whose path has an extension counts as
        /// a file, otherwise as a folder. For example, C:\Reports\Sales.rdl selects File and
        /// C:\Reports selects Folder. Null, other location types and blank paths send nothing.
        /// </summary>
        public static void InitializeFromLocation(Location location, Guid instanceId)
        {
            if (location is WebLocation)
            {
                Messenger.Default.Send(new SsrsWebLocationSelectedMessage((WebLocation) location), instanceId);
                return;
            }

            var fileLocation = location as FileLocation;
            if (String.IsNullOrWhiteSpace(fileLocation?.Path))
            {
                return;
            }

            if (Path.HasExtension(fileLocation.Path))
            {
                Messenger.Default.Send(new SsrsFileLocationSelectedMessage(fileLocation.Path), instanceId);
                return;
            }

            Messenger.Default.Send(new SsrsDirectoryLocationSelectedMessage(fileLocation.Path), instanceId);
        }

        #endregion Public Method(s)

        #endregion Public Member(s)

        #region Private Member(s)

        #region Private Property(s)

        /// <summary>
        /// Used only to resume a pending ValidateSsrsLocationMessage after the asynchronous test;
        /// OnValidationCompleted subscribes for one completion and then detaches itself.
        /// </summary>
        private event EventHandler<ValidationCompleteEventArgs> ValidationCompleted;

        #endregion Private Property(s)

        #region Private Method(s)

        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity",
            Justification = "Not complex.")]
        private void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
        {
            if (String.IsNullOrWhiteSpace(args?.PropertyName))
            {
                return;
            }

            switch (args.PropertyName)
            {
                case "FileSystemLocation":
                    if (CurrentSelectedType != SsrsLocationType.File || FileLocation == null)
                    {
                        break;
                    }

                    FileLocation.Path = FileSystemLocation;
                    break;

                case "FolderPathLocation":
                    if (CurrentSelectedType != SsrsLocationType.Folder || FolderLocation == null)
                    {
                        break;
                    }

                    FolderLocation.Path = FolderPathLocation;
                    break;

                case "WebServiceLocation":
                    if ((CurrentSelectedType != SsrsLocationType.WebServerDefaultPath && CurrentSelectedType != SsrsLocationType.WebServerUserSpecifiedPath) || WebLocation == null)
                    {
                        break;
                    }

                    WebLocation.WebService = WebServiceLocation;
                    // A new server URL invalidates the last test, so a later ValidateSsrsLocation
                    // call probes the server again instead of accepting at once.
                    IsWebServiceValidationSuccessful = IsWebServiceValidationFailed = false;
                    break;

                case "WebServicePath":
                    if ((CurrentSelectedType != SsrsLocationType.WebServerDefaultPath && CurrentSelectedType != SsrsLocationType.WebServerUserSpecifiedPath) || WebLocation == null)
                    {
                        break;
                    }

                    WebLocation.Path =  WebServicePath;
                    break;
                
                case "WebServiceUserName":
                    if ((CurrentSelectedType != SsrsLocationType.WebServerDefaultPath && CurrentSelectedType != SsrsLocationType.WebServerUserSpecifiedPath) || WebLocation == null)
                    {
                        break;
                    }

                    WebLocation.UserName = WebServiceUserName;
                    break;

                case "WebServicePassword":
                    if (CurrentSelectedType == SsrsLocationType.WebServerDefaultPath || CurrentSelectedType == SsrsLocationType.WebServerUserSpecifiedPath)
                    {
                        if (WebLocation != null)
                        {
                            WebLocation.Password = WebServicePassword;
                        }
                    }
                    break;
            }
        }

        /// <summary>
        /// Makes sure a Location object exists for the chosen kind and seeds the bound properties
        /// from the new object's values before switching CurrentSelectedType. Because the switch
        /// comes last, those seeding writes are not echoed back by OnPropertyChanged. An existing
        /// object keeps its values when the user switches back to its kind.
        /// </summary>
        private void OnTypeChecked(SsrsLocationType type)
        {
            if (type == SsrsLocationType.File)
            {
                if (FileLocation == null)
                {
                    FileLocation = (FileLocation) Location.CreateLocation(ResourceLocationType.SsrsFileLocation);
                    FileSystemLocation = FileLocation.Path;
                }

                CurrentSelectedType = SsrsLocationType.File;
                return;
            }

            if (type == SsrsLocationType.Folder)
            {
                if (FolderLocation == null)
                {
                    FolderLocation = (FileLocation) Location.CreateLocation(ResourceLocationType.SsrsFileLocation);
                    FolderPathLocation = FolderLocation.Path;
                }

                CurrentSelectedType = SsrsLocationType.Folder;
                return;
            }

            // Any other value leaves both the objects and the selection unchanged.
            if (type != SsrsLocationType.WebServerDefaultPath && type != SsrsLocationType.WebServerUserSpecifiedPath)
            {
                return;
            }

            if (WebLocation == null)
            {
                WebLocation = (WebLocation) Location.CreateLocation(ResourceLocationType.SsrsWebLocation);
                WebServiceLocation = WebLocation.WebService;
                WebServicePath = WebLocation.Path;
                WebServiceUserName = WebLocation.UserName;
                WebServicePassword = WebLocation.Password;
            }

            // Both web kinds share one WebLocation; switching between them changes only the
            // selected kind and how TestServer and the path default behave.
            CurrentSelectedType = type;
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Necessary to catch possible connection exceptions")]
        private void OnValidateWebService(ValidateSsrsLocationMessage validateSsrsLocationMessage = null)
        {
            WebServiceValidationMessage = null;
            IsWebServiceValidationSuccessful = IsWebServiceValidationFailed = false;
            IsWebServiceValidationBusy = true;

            var uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();
            Task<Tuple<Uri, bool, string>>.Factory.StartNew(TestServer).ContinueWith(
                t =>
                    {
                        try
                        {
                            if (t.Result == null)
                            {
                                WebServiceValidationMessage = Strings.TheWebServiceCouldNotBeValidated;
                                IsWebServiceValidationFailed = true;
                                IsWebServiceValidationSuccessful = false;
                                return;
                            }

                            // Setting WebServiceLocation first matters. When the URL changes, its
                            // change handler clears both flags, so they are assigned only after
                            // it.
                            WebServiceLocation = t.Result.Item1;
                            IsWebServiceValidationSuccessful = t.Result.Item2;
                            IsWebServiceValidationFailed = !IsWebServiceValidationSuccessful;
                            WebServiceValidationMessage = t.Result.Item3;

                            if (!string.IsNullOrWhiteSpace(WebServicePath))
                            {
                                return;
                            }

                            if (_currentSelectedType == SsrsLocationType.WebServerDefaultPath)
                            {
                                WebServicePath = "/";
                                return;
                            }

                            try
                            {
                                if (WebServiceLocation != null)
                                {
                                    // GetLeftPart throws InvalidOperationException for a relative
                                    // Uri; the path then simply stays empty.
                                    WebServicePath = WebServiceLocation.GetLeftPart(UriPartial.Authority);
                                }
                            }
                            catch (InvalidOperationException)
                            {
                            }
                        }
                        catch (AggregateException ae)
                        {
                            // Reading t.Result rethrows a failure from TestServer wrapped in
                            // AggregateException; the innermost exception's message is what the
                            // user sees.
                            var baseException = ae.Flatten().GetBaseException();
                            WebServiceValidationMessage = baseException.Message;
                            IsWebServiceValidationFailed = true;
                            IsWebServiceValidationSuccessful = false;
                        }
                        catch (Exception ex)
                        {
                            WebServiceValidationMessage = ex.GetBaseException().Message;
                            IsWebServiceValidationFailed = true;
                            IsWebServiceValidationSuccessful = false;
                        }
                        finally
                        {
                            // Runs on every exit path, so the busy flag always clears and a
                            // pending validation request always gets its callback.
                            IsWebServiceValidationBusy = false;
                            RaiseValidationCompleted(validateSsrsLocationMessage);
                        }
                    }, uiScheduler);
        }

        private void SsrsDirectoryLocationSelected(SsrsDirectoryLocationSelectedMessage message)
        {
            if (message == null)
            {
                return;
            }

            // Folder is selected before the path is set, so OnPropertyChanged copies the path into
            // FolderLocation. In the other order the copy would be skipped, and a newly created
            // FolderLocation would overwrite FolderPathLocation with its default.
            OnTypeChecked(SsrsLocationType.Folder);
            FolderPathLocation = message.Path;
        }

        private void SsrsFileLocationSelected(SsrsFileLocationSelectedMessage message)
        {
            if (message == null)
            {
                return;
            }

            // Same ordering as the folder case: select File first so the path flows into
            // FileLocation.
            OnTypeChecked(SsrsLocationType.File);
            FileSystemLocation = message.Path;
        }

        private void SsrsWebLocationSelected(SsrsWebLocationSelectedMessage message)
        {
            var location = message?.Location as WebLocation;

            if (location == null)
            {
                return;
            }

            // A path starting with "http" in any case means a user-specified path. Anything else,
            // null included, means the default-path kind.
            OnTypeChecked(location.Path != null && location.Path.StartsWith("http", StringComparison.OrdinalIgnoreCase)
                ? SsrsLocationType.WebServerUserSpecifiedPath
                : SsrsLocationType.WebServerDefaultPath);

            // A fresh WebLocation is filled and assigned last, so the incoming object is never
            // stored. During the writes below, WebLocation still refers to the previous object,
            // and OnPropertyChanged copies the same values into it before it is replaced.
            var webLocation = (WebLocation) Location.CreateLocation(ResourceLocationType.SsrsWebLocation);

            // Setting WebServiceLocation here also clears any earlier validation result.
            WebServiceLocation = webLocation.WebService = location.WebService;
            WebServicePath = webLocation.Path = location.Path;
            WebServiceUserName = webLocation.UserName = location.UserName;
            WebServicePassword = webLocation.Password = location.Password;

            WebLocation = webLocation;
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Necessary for connection errors")]
        private Tuple<Uri, bool, string> TestServer()
        {
            var serverUri = WebServiceLocation;
            var updatedUri = serverUri;

            // A null WebServiceLocation fails immediately with the invalid-URL message and no
            // network call.
            if (string.IsNullOrWhiteSpace(serverUri?.ToString()))
            {
                return new Tuple<Uri, bool, string>(serverUri, false, Strings.SelectSsrsLocationViewModel_The_web_service_URL_is_not_valid_);
            }

            WebServiceResultEventArgs resultEventArgs;

            try
            {
                resultEventArgs = SsrsWebService2010.TestWebserverConnection(serverUri);
            }
            catch (Exception ex)
            {
                resultEventArgs = new WebServiceResultEventArgs
                    {
                        ErrorMessage = ex.Message, ExceptionMessage = ex.Message, IsErrorPresent = true
                    };
            }

            if (resultEventArgs != null && resultEventArgs.IsErrorPresent && !string.IsNullOrWhiteSpace(resultEventArgs.ExceptionMessage))
            {
                // resultEventArgs is passed by ref, so it keeps the first attempt's result when
                // TestUpdatedUri skips a URL that already ends in .asmx.
                updatedUri = TestUpdatedUri(serverUri, updatedUri, ref resultEventArgs);
            }

            if (resultEventArgs != null && resultEventArgs.IsErrorPresent && !string.IsNullOrWhiteSpace(resultEventArgs.ExceptionMessage))
            {
                // The out parameter always replaces the previous result, even when this last
                // attempt fails too. The user-specified kind selects the _vti_bin variant of the
                // path.
                updatedUri = TestFullyQualifiedUri(serverUri, updatedUri, _currentSelectedType == SsrsLocationType.WebServerUserSpecifiedPath, out resultEventArgs);
            }

            if (resultEventArgs == null)
            {
                return new Tuple<Uri, bool, string>(serverUri, false, Strings.SelectSsrsLocationViewModel_A_response_wasn_t_returned_from_the_server___Please_ensure_that_the_URL_is_valid_and_that_you_have_permissions_to_access_the_server_);
            }

            var error = resultEventArgs.IsErrorPresent ? resultEventArgs.ErrorMessage : null;
            var exceptionMessage = resultEventArgs.IsErrorPresent ? resultEventArgs.ExceptionMessage : null;

            // Success requires both no error flag and a blank ErrorMessage.
            var isSuccessful = !resultEventArgs.IsErrorPresent && string.IsNullOrWhiteSpace(resultEventArgs.ErrorMessage);
            string resultError = null;

            // Error and exception texts that match, ignoring case and surrounding whitespace, are
            // shown once. Otherwise they are joined with a blank line, error first. When only one
            // is present, that one alone is used.
            if (error != null && exceptionMessage != null && String.Compare(error.Trim(), exceptionMessage.Trim(), StringComparison.OrdinalIgnoreCase) == 0)
            {
                resultError = error;
            }
            else
            {
                if (error != null)
                {
                    resultError = error;
                }

                if (exceptionMessage != null)
                {
                    resultError = resultError != null
                        ? $"{resultError.Trim()}{Environment.NewLine}{Environment.NewLine}{exceptionMessage}"
                        : exceptionMessage;
                }
            }

            resultError = resultError?.Trim() ?? string.Empty;
            // On failure the entered URL is returned rather than the last guessed address, so the
            // continuation does not rewrite the field to a URL that never answered.
            return new Tuple<Uri, bool, string>(isSuccessful ? updatedUri : serverUri, isSuccessful, resultError);
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Catching connection exceptions")]
        private static Uri TestFullyQualifiedUri(Uri serverUri, Uri updatedUri, bool isSharePoint, out WebServiceResultEventArgs resultEventArgs)
        {
            // Backslashes are turned into forward slashes before the trailing slashes are trimmed,
            // so srv\ also loses its separator.
            var bareUri = serverUri.ToString().Trim().Replace('\\', '/').TrimEnd('/');

            if (isSharePoint)
            {
                bareUri += @"/_vti_bin/ReportServer/ReportService2010.asmx";
            }
            else
            {
                bareUri += @"/ReportServer/ReportService2010.asmx";
            }

            if (!bareUri.StartsWith("http", StringComparison.OrdinalIgnoreCase))
            {
                bareUri = "http://" + bareUri;
            }

            try
            {
                // If the Uri constructor throws, the returned URI is the one passed in, while
                // resultEventArgs carries the error.
                updatedUri = new Uri(bareUri);
                resultEventArgs = SsrsWebService2010.TestWebserverConnection(updatedUri);
            }
            catch (Exception ex)
            {
                resultEventArgs = new WebServiceResultEventArgs
                {
                    ErrorMessage = ex.Message, ExceptionMessage = ex.Message, IsErrorPresent = true
                };
            }

            return updatedUri;
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Catching connection exceptions")]
        private static Uri TestUpdatedUri(Uri serverUri, Uri updatedUri, ref WebServiceResultEventArgs resultEventArgs)
        {
            var bareUri = serverUri.ToString();

            if (bareUri.EndsWith(".ASMX", StringComparison.OrdinalIgnoreCase))
            {
                return updatedUri;
            }

            bareUri = bareUri.TrimEnd('/') + "/ReportService2010.asmx";

            try
            {
                updatedUri = new Uri(bareUri);
                resultEventArgs = SsrsWebService2010.TestWebserverConnection(updatedUri);
            }
            catch (Exception ex)
            {
                resultEventArgs = new WebServiceResultEventArgs
                {
                    ErrorMessage = ex.Message, ExceptionMessage = ex.Message, IsErrorPresent = true
                };
            }

            return updatedUri;
        }

        /// <summary>
        /// Answers a validation request. File and folder kinds, and web kinds that already passed a
        /// test, are accepted at once. Otherwise a web test is started and the callback receives
        /// its outcome when ValidationCompleted is raised.
        /// </summary>
        private void ValidateSsrsLocation(ValidateSsrsLocationMessage validateSsrsLocationMessage)
        {
            if (validateSsrsLocationMessage == null)
            {
                throw new ArgumentNullException(nameof(validateSsrsLocationMessage));
            }

            if ((CurrentSelectedType != SsrsLocationType.WebServerDefaultPath && CurrentSelectedType != SsrsLocationType.WebServerUserSpecifiedPath) ||
                IsWebServiceValidationSuccessful)
            {
                validateSsrsLocationMessage.Callback(true);
                return;
            }

            // The one-shot handler is attached before the test starts, so it is in place when the
            // continuation raises the event.
            ValidationCompleted += OnValidationCompleted;
            OnValidateWebService(validateSsrsLocationMessage);
        }

        private void OnValidationCompleted(object sender, ValidationCompleteEventArgs e)
        {
            ValidationCompleted -= OnValidationCompleted;

            // A completion started from the button command carries a null message and is ignored
            // here, although the handler has already detached itself.
            if (e?.ValidateSsrsLocationMessage == null)
            {
                return;
            }

            // The continuation sets IsWebServiceValidationSuccessful before raising the event, so
            // this is the outcome of the test just finished.
            e.ValidateSsrsLocationMessage.Callback(IsWebServiceValidationSuccessful);
        }

        private void RaiseValidationCompleted(ValidateSsrsLocationMessage validateSsrsLocationMessage)
        {
            // Passes along the originating request, or null for a button-started test.
            ValidationCompleted.Raise(this, new ValidationCompleteEventArgs(validateSsrsLocationMessage));
        }

        #endregion Private Method(s)

        #region Nested Type(d)

        /// <summary>
        /// Carries the originating request through the private event so the handler can answer the
        /// right caller.
        /// </summary>
        private sealed class ValidationCompleteEventArgs : System.EventArgs
        {
            public ValidationCompleteEventArgs(ValidateSsrsLocationMessage validateSsrsLocationMessage)
            {
                ValidateSsrsLocationMessage = validateSsrsLocationMessage;
            }

            public ValidateSsrsLocationMessage ValidateSsrsLocationMessage { get; }
        }

        #endregion Nested Type(d)

        #endregion Private Member(s)
    }
}
