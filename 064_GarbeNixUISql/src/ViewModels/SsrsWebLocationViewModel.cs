/*
 * Edits an SSRS web location and checks whether its web service answers. The constructor creates
 * the Location; Password, Path, UserName and WebService read and write straight through to it, so
 * it must be non-null before they are used. ValidateWebServiceCommand runs TestServer on a worker
 * task. It then copies the outcome into the success, failure and message properties on the UI
 * thread, and adopts the URL that answered. The command's can-execute check is false while
 * validation is busy.
 */
namespace GarbeNix.UI.Sql.ViewModels
{
	using GalaSoft.MvvmLight.Command;
	using GarbeNix.Common.ResourceLocations;
	using GarbeNix.UI.Sql.EventArguments;
	using System;
	using System.Diagnostics.CodeAnalysis;
	using System.Threading.Tasks;

	public class SsrsWebLocationViewModel : AlsavioViewModelBase
	{
		public const string LocationPropertyName = "Location";

		private bool _isWebServiceValidationBusy;

		private bool _isWebServiceValidationFailed;

		private bool _isWebServiceValidationSuccessful;

		private WebLocation _location;

		private string _webServiceValidationMessage;

		[SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors", Justification = "Reviewed")]
		public SsrsWebLocationViewModel()
		{
			// The as cast gives null if the factory returns another type, and the pass-through
			// properties would then throw.
			this.Location = GarbeNix.Common.ResourceLocations.Location.CreateLocation(ResourceLocationType.SsrsWebLocation) as WebLocation;

			//Validate commands
			this.ValidateWebServiceCommand = new RelayCommand(this.OnValidateWebService, () => !this.IsWebServiceValidationBusy);
		}

		public bool IsWebServiceValidationBusy
		{
			get
			{
				return this._isWebServiceValidationBusy;
			}

			private set
			{
				if (this._isWebServiceValidationBusy == value)
				{
					return;
				}

				this._isWebServiceValidationBusy = value;

				this.RaisePropertyChanged("IsWebServiceValidationBusy");
			}
		}

		public bool IsWebServiceValidationFailed
		{
			get
			{
				return this._isWebServiceValidationFailed;
			}

			private set
			{
				if (this._isWebServiceValidationFailed == value)
				{
					return;
				}

				this._isWebServiceValidationFailed = value;

				this.RaisePropertyChanged("IsWebServiceValidationFailed");
			}
		}

		public bool IsWebServiceValidationSuccessful
		{
			get
			{
				return this._isWebServiceValidationSuccessful;
			}

			private set
			{
				if (this._isWebServiceValidationSuccessful == value)
				{
					return;
				}

				this._isWebServiceValidationSuccessful = value;

				this.RaisePropertyChanged("IsWebServiceValidationSuccessful");
			}
		}

		/// <summary>
		/// Replacing Location raises only Location, not the Password, Path, UserName or WebService
		/// notifications that read from it.
		/// </summary>
		public WebLocation Location
		{
			get
			{
				return this._location;
			}

			set
			{
				if (this._location == value)
				{
					return;
				}

				this._location = value;
				this.RaisePropertyChanged(LocationPropertyName);
			}
		}

		public string Password
		{
			get
			{
				return this._location.Password;
			}

			set
			{
				if (this._location.Password == value)
				{
					return;
				}

				this._location.Password = value;
				this.RaisePropertyChanged("Password");
			}
		}

		public string Path
		{
			get
			{
				return this._location.Path;
			}

			set
			{
				if (this._location.Path == value)
				{
					return;
				}

				this._location.Path = value;
				this.RaisePropertyChanged("Path");
			}
		}

		public string UserName
		{
			get
			{
				return this._location.UserName;
			}

			set
			{
				if (this._location.UserName == value)
				{
					return;
				}

				this._location.UserName = value;
				this.RaisePropertyChanged("UserName");
			}
		}

		public RelayCommand ValidateWebServiceCommand { get; private set; }

		public Uri WebService
		{
			get
			{
				return this._location.WebService;
			}

			set
			{
				if (this._location.WebService == value)
				{
					return;
				}

				this._location.WebService = value;
				this.RaisePropertyChanged("WebService");
			}
		}

		public string WebServiceValidationMessage
		{
			get
			{
				return this._webServiceValidationMessage;
			}

			private set
			{
				if (this._webServiceValidationMessage == value)
				{
					return;
				}

				this._webServiceValidationMessage = value;
				this.RaisePropertyChanged("WebServiceValidationMessage");
			}
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "General error trap")]
		private void OnValidateWebService()
		{
			// Both flags are cleared before the run so no earlier outcome shows while busy.
			this.IsWebServiceValidationSuccessful = this.IsWebServiceValidationFailed = false;

			this.IsWebServiceValidationBusy = true;

			// Captured here on the UI thread, so the continuation and its property changes run on
			// that thread.
			var uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();
			Task<Tuple<Uri, bool, string>>.Factory.StartNew(this.TestServer).ContinueWith(
				t =>
			{
				try
				{
					// Reading Result rethrows a fault from TestServer as an AggregateException,
					// handled below.
					if (t.Result != null)
					{
						if (t.Result.Item2)
						{
							// Only a successful test replaces WebService, with the variant URL
							// that answered.
							this.WebService = t.Result.Item1;
						}

						this.IsWebServiceValidationSuccessful = t.Result.Item2;
						this.IsWebServiceValidationFailed = !this.IsWebServiceValidationSuccessful;

						this.WebServiceValidationMessage = t.Result.Item3;
					}
				}
				catch (AggregateException ex)
				{
					// Flattening and taking the base exception gives the innermost message.
					var exception = ex.Flatten().GetBaseException();
					this.WebServiceValidationMessage = exception.Message;
					this.IsWebServiceValidationFailed = true;
					this.IsWebServiceValidationSuccessful = false;
				}
				catch (Exception ex)
				{
					this.WebServiceValidationMessage = ex.GetBaseException().Message;
					this.IsWebServiceValidationFailed = true;
					this.IsWebServiceValidationSuccessful = false;
				}
				finally
				{
					//Clear the busy state
					this.IsWebServiceValidationBusy = false;
				}
			}, uiScheduler);
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "General error trap")]
		private Tuple<Uri, bool, string> TestServer()
		{
			// Runs on a worker thread; webService tracks the URL last tried and is returned as
			// Item1.
			var serverReportingServices = this.WebService;
			var webService = serverReportingServices;

			if (string.IsNullOrWhiteSpace(serverReportingServices.ToString()))
			{
				return new Tuple<Uri, bool, string>(serverReportingServices, false, "The web service URL is not valid.");
			}

			WebServiceResultEventArgs webServiceResult;
			try
			{
				var sqlServerReportServer = new SqlServerReportServer2010(serverReportingServices);

				webServiceResult = sqlServerReportServer.TestWebserverConnection();
			}
			catch (Exception ex)
			{
				// A failure becomes an error result with the same text in both message fields, so
				// the fallback attempts below still run.
				webServiceResult = new WebServiceResultEventArgs { ErrorMessage = ex.Message, ExceptionMessage = ex.Message, IsErrorPresent = true };
			}

			//Test alternate URL
			if (webServiceResult != null && webServiceResult.IsErrorPresent && !string.IsNullOrWhiteSpace(webServiceResult.ExceptionMessage))
			{
				var url = serverReportingServices.ToString();

				if (!url.ToUpperInvariant().EndsWith(".ASMX", StringComparison.OrdinalIgnoreCase))
				{
					url = url.TrimEnd('/');
					url += "/ReportService2010.asmx";

					try
					{
						webService = new Uri(url);
						var sqlServerReportServer = new SqlServerReportServer2010(webService);
						webServiceResult = sqlServerReportServer.TestWebserverConnection();
					}
					catch (Exception ex)
					{
						webServiceResult = new WebServiceResultEventArgs { ErrorMessage = ex.Message, ExceptionMessage = ex.Message, IsErrorPresent = true };
					}
				}
			}

			//Test alternate URL
			if (webServiceResult != null && webServiceResult.IsErrorPresent && !string.IsNullOrWhiteSpace(webServiceResult.ExceptionMessage))
			{
				var url = serverReportingServices.ToString().Trim().Replace('\\', '/').TrimEnd('/');
				url += "/ReportServer/ReportService2010.asmx";
				if (!url.StartsWith("http", StringComparison.OrdinalIgnoreCase))
				{
					url = "http://" + url;
				}

				try
				{
					webService = new Uri(url);
					var sqlServerReportServer = new SqlServerReportServer2010(webService);
					webServiceResult = sqlServerReportServer.TestWebserverConnection();
				}
				catch (Exception ex)
				{
					webServiceResult = new WebServiceResultEventArgs { ErrorMessage = ex.Message, ExceptionMessage = ex.Message, IsErrorPresent = true };
				}
			}

			if (webServiceResult != null)
			{
				// On success both messages are null, so Item3 holds only the two newlines.
				var errorMessage = webServiceResult.IsErrorPresent ? webServiceResult.ErrorMessage : null;
				var exceptionMessage = webServiceResult.IsErrorPresent ? webServiceResult.ExceptionMessage : null;
				// Success needs both no error flag and a blank ErrorMessage.
				var isResultSuccessful = !webServiceResult.IsErrorPresent && string.IsNullOrWhiteSpace(webServiceResult.ErrorMessage);

				return new Tuple<Uri, bool, string>(webService, isResultSuccessful, errorMessage + Environment.NewLine + Environment.NewLine + exceptionMessage);
			}

			// Reached only when the last TestWebserverConnection call returned null.
			return new Tuple<Uri, bool, string>(webService, false, "A response wasn't returned from the server.  Please ensure that the URL is valid and that you have permissions to access the server.");
		}
	}
}
