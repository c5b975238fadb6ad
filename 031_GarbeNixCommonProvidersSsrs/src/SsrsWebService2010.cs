using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.ServiceModel;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssrs.Helpers;
using GarbeNix.Common.Providers.Ssrs.Models;
using GarbeNix.Common.Providers.Ssrs.Properties;
using GarbeNix.Common.Providers.Ssrs.ReportServer2010WebService;
using GarbeNix.UI.Sql.EventArguments;

namespace GarbeNix.Common.Providers.Ssrs {
	/// <summary>
	/// A class that represents a connection to a Report Server web management service
	/// </summary>
	public sealed class SsrsWebService2010 : IDisposable {

		#region Constructor

		/// <summary>
		/// Constructs a new instance of this class using the default credential type of Ntlm
		/// </summary>
		/// <param name="endpointUri">The URI of the Report Server web management service</param>
		public SsrsWebService2010(Uri endpointUri)
			: this(endpointUri, HttpClientCredentialType.Ntlm) {
		}

		/// <summary>
		/// Constructs a new instance of this class using the default credential type of Ntlm
		/// </summary>
		/// <param name="endpointUri">The URI of the Report Server web management service</param>
		/// <param name="useNegotiate">If this is true, Negotiate will be used instaed of Ntlm</param>
		public SsrsWebService2010(Uri endpointUri, bool useNegotiate)
			: this(endpointUri, useNegotiate ? HttpClientCredentialType.Windows : HttpClientCredentialType.Ntlm) {
		}

		private SsrsWebService2010(Uri endpointUri, HttpClientCredentialType credentialType) {
			// The credential type is fixed when the client is created; switching to Negotiate
			// needs a new instance.
			this._client = HttpClientFactory.CreateNewClient(endpointUri, credentialType);
		}

		#endregion

		#region Public Members

		/// <summary>
		/// This returns true if the current instance needs to switch to Negotiate authentication
		/// </summary>
		public bool CredentialChangeNeeded { get; private set; }

		/// <summary>
		/// This runs a test to determine if Negotiate is required for authentication
		/// </summary>
		public void TestCredentialType() {
			// A FaultException proves the request was authenticated and answered, so the current
			// credential type works. Only a CommunicationException, which is also the base of
			// other transport failures, flags the switch to Negotiate.
			try {
				CatalogItem[] catalogItems;
				this._client.ListChildren(null, "/", false, out catalogItems);
			} catch (FaultException) {
				//we're just testing the credentials.  We don't need to get a response.
			} catch (CommunicationException) {
				this.CredentialChangeNeeded = true;
			}
		}

		/// <summary>
		/// This tests the web server connection and returns a WebServiceResultEventArgs that outlines the result
		/// </summary>
		/// <param name="uri">The URI of the web service on the report server</param>
		/// <returns>WebServiceResultEventArgs describing the result</returns>
		public static WebServiceResultEventArgs TestWebserverConnection(Uri uri) {
			// Two passes are needed: the first client only probes which credential type the server
			// accepts, and the second is built with that choice for the real check.
			bool useNegotiate = false;

			using (var testGenerator = new SsrsWebService2010(uri)) {
				testGenerator.TestCredentialType();
				if (testGenerator.CredentialChangeNeeded)
					useNegotiate = true;
			}

			using (var generator = new SsrsWebService2010(uri, useNegotiate)) {
				var connectionResult = new WebServiceResultEventArgs();
				try {
					// A null item type list is treated as a failed connection even though no
					// exception was raised.
					if (generator.ListItemTypes() == null) {
						connectionResult.IsErrorPresent = true;
						connectionResult.ErrorMessage = Strings.SsrsWebService2010_Couldn_t_connect_to_the_web_service_;
					}
				} catch (EndpointNotFoundException ex) {
					connectionResult.ErrorMessage = string.Format(CultureInfo.CurrentCulture, Strings.SsrsWebService2010_Couldn_t_reach_the_web_service__Message_returned_from_engine___0_, ex.Message);
					connectionResult.ExceptionMessage = ex.Message;
					connectionResult.IsErrorPresent = true;
				} catch (FaultException ex) {
					connectionResult.ErrorMessage = string.Format(CultureInfo.CurrentCulture, Strings.SsrsWebService2010_There_was_an_error_while_attempting_to_connect_to_the_web_service__Message_returned_from_engine___0_, ex.Message);
					connectionResult.ExceptionMessage = ex.Message;
					connectionResult.IsErrorPresent = true;
				} catch (CommunicationException ex) {
					connectionResult.ErrorMessage = string.Format(CultureInfo.CurrentCulture, Strings.SsrsWebService2010_There_was_an_error_communicating_with_the_web_service__Message_returned_from_engine___0_, ex.Message);
					connectionResult.ExceptionMessage = ex.Message;
					connectionResult.IsErrorPresent = true;
				}

				return connectionResult;
			}
		}

		/// <summary>
		/// Retrieve the parameters associated with the specified report item
		/// </summary>
		/// <param name="reportItem">The instance of the SsrsCatalogItem which the parameters will be retrieved</param>
		/// <param name="forRendering">If true, the caches report parameter will be retrieved if the report has been cached.</param>
		/// <returns>An enumeration of <see cref="ItemParameter"/>s that represents the parameters on the specified item</returns>
		public IEnumerable<ItemParameter> RetrieveItemParameters(SsrsCatalogItem reportItem, bool forRendering) {
			// Only reports carry parameters here; other item types are rejected before any service
			// call.
			if (reportItem == null) throw new ArgumentNullException("reportItem");
			if (reportItem.ItemType != SsrsItemType.Report)
				throw new ArgumentException(Strings.Can_only_retrieve_parameters_for_a_report, "reportItem");

			ItemParameter[] itemParameters;
			// This calls the client directly, not through RunServiceFunction, so WCF exceptions
			// reach the caller unwrapped.
			this._client.GetItemParameters(null, reportItem.Path, null, forRendering, null, null, out itemParameters);

			return itemParameters;
		}

		/// <summary>
		/// List the acceptable item types on the server
		/// </summary>
		/// <returns>An array of strings listing the supported/acceptable item types</returns>
		private string[] ListItemTypes() {
			string[] itemTypeList;
			// Also called outside RunServiceFunction, so TestWebserverConnection can map each
			// exception type to its own message.
			this._client.ListItemTypes(null, out itemTypeList);
			return itemTypeList;
		}

		/// <summary>
		/// Processes the specified catalog path.
		/// Subfolders will be processed recursively
		/// </summary>
		/// <param name="startingPath">The starting path for Report Catalog to process</param>
		/// <returns>The cataloged representation of the catalog item processed</returns>
		public SsrsCatalogItem ProcessPath(string startingPath) {
			// Stays null for the item types that are deliberately ignored, so callers must handle
			// a null result.
			SsrsCatalogItem catalogItem = null;
			SsrsItemType itemType = this.GetItemType(startingPath);
			switch (itemType) {
				case SsrsItemType.Folder:
				case SsrsItemType.Site:
					catalogItem = this.ProcessFolder(startingPath);
					break;
				case SsrsItemType.DataSource:
				case SsrsItemType.Report:
				case SsrsItemType.DataSet:
					catalogItem = this.CreateCatalogItemFromProperties(startingPath);
					break;
				case SsrsItemType.Component:
				case SsrsItemType.Model:
				case SsrsItemType.LinkedReport:
				case SsrsItemType.Resource:
				case SsrsItemType.Unknown:
					break;
				default:
					// Reached only if SsrsItemType gains a value not listed in this switch; the
					// same list is kept in ProcessFolder and both must change together.
					throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, Strings.ReportItemTypeNotRecognized, itemType));
			}

			return catalogItem;
		}

		private SsrsCatalogItem ProcessFolder(string path) {
			SsrsCatalogItem catalogItem = this.CreateCatalogItemFromProperties(path);
			return this.ProcessFolder(catalogItem);
		}

		/// <summary>
		/// Builds an item from the property list; any property the server does not return becomes
		/// an empty string.
		/// </summary>
		private SsrsCatalogItem CreateCatalogItemFromProperties(string path) {
			IList<Property> properties = this.GetItemProperties(path);

			return new SsrsCatalogItem {
				Name = GetProperty(properties, "Name"),
				Path = GetProperty(properties, "Path"),
				Description = GetProperty(properties, "Description"),
				Hidden = Convert.ToBoolean(GetProperty(properties, "Hidden"), CultureInfo.CurrentCulture),
				ItemType = SsrsItemTypeConverter.Convert(GetProperty(properties, "Type")),
				VirtualPath = GetProperty(properties, "VirtualPath"),
			};
		}

		private static string GetProperty(IEnumerable<Property> properties, [System.ComponentModel.Localizable(false)]  string propertyName) {
			var property = properties.FirstOrDefault(item => item.Name == propertyName);
			if (property != null)
				return property.Value;

			// A missing property gives an empty string rather than null, so the string fields of
			// the built item are never null.
			return string.Empty;
		}

		/// <summary>
		/// Breadth-first walk with a queue rather than recursion, so deep folder trees cannot
		/// overflow the stack. Each child folder is attached to its parent before it is queued, so
		/// the returned root holds the whole tree.
		/// </summary>
		private SsrsCatalogItem ProcessFolder(SsrsCatalogItem catalogItem) {
			var foldersToProcess = new Queue<SsrsCatalogItem>();
			foldersToProcess.Enqueue(catalogItem);

			while (foldersToProcess.Count > 0) {
				var folder = foldersToProcess.Dequeue();

				// ListChilden allows faults, so a folder the caller cannot read comes back null
				// and is skipped instead of stopping the whole walk.
				var children = this.ListChilden(folder.Path);
				if (children == null)
					continue;

				var folderChildren = children.Select(ConvertToSsrsCatalogItem);

				foreach (var item in folderChildren) {
					switch (item.ItemType) {
						case SsrsItemType.Folder:
						case SsrsItemType.Site:
							folder.Add(item);
							foldersToProcess.Enqueue(item);
							break;
						case SsrsItemType.DataSource:
						case SsrsItemType.Report:
						case SsrsItemType.DataSet:
							folder.Add(item);
							break;
						case SsrsItemType.Component:
						case SsrsItemType.Model:
						case SsrsItemType.LinkedReport:
						case SsrsItemType.Resource:
						case SsrsItemType.Unknown:
							break;
						default:
							throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, Strings.ReportItemTypeNotRecognized, item.ItemType));
					}
				}
			}

			return catalogItem;
		}

		private static SsrsCatalogItem ConvertToSsrsCatalogItem(CatalogItem item) {
			return new SsrsCatalogItem {
				Name = item.Name,
				Path = item.Path,
				Description = item.Description,
				Hidden = item.HiddenSpecified && item.Hidden,
				ItemType = SsrsItemTypeConverter.Convert(item.TypeName),
				VirtualPath = item.VirtualPath,
			};
		}

		/// <summary>
		/// Unlike ListChilden, this does not allow faults: an unreadable starting path throws
		/// CrawlerException rather than returning a default type.
		/// </summary>
		private SsrsItemType GetItemType(string path) {
			return this.RunServiceFunction(client => {
				string itemType;
				client.GetItemType(null, path, out itemType);
				return SsrsItemTypeConverter.Convert(itemType);
			}, path);
		}

		private IList<Property> GetItemProperties(String path) {
			return this.RunServiceFunction(client => {
				Property[] properties;
				client.GetProperties(null, null, path, null, out properties);
				return properties;
			}, path);
		}

		private IEnumerable<CatalogItem> ListChilden(string path) {
			return this.RunServiceFunction(client => {
				CatalogItem[] children;
				// Not recursive; ProcessFolder handles nesting itself.
				client.ListChildren(null, path, false, out children);
				return children;

			}, path, true);
		}

		internal DataSourceDefinition GetDataSource(string path) {
			return this.RunServiceFunction(client => {
				DataSourceDefinition definition;
				client.GetDataSourceContents(null, path, out definition);
				return definition;
			}, path);
		}

		internal DataSource[] GetItemDataSources(String path) {
			return this.RunServiceFunction(client => {
				DataSource[] dataSources;
				client.GetItemDataSources(null, path, out dataSources);
				return dataSources;
			}, path);
		}

		internal GarbeNix.Common.Providers.Ssrs.ReportServer2010WebService.ItemParameter[] GetItemParameters(string path) {
			return this.RunServiceFunction(client => {
				ItemParameter[] itemParameters;
				client.GetItemParameters(null, path, null, false, null, null, out itemParameters);
				return itemParameters;
			}, path);
		}

		internal byte[] GetDataSet(string path) {
			return this.RunServiceFunction(client => {
				byte[] definition;
				client.GetItemDefinition(null, path, out definition);
				return definition;
			}, path);
		}

		internal byte[] GetReport(string path) {
			return this.RunServiceFunction(client => {
				byte[] definition;
				client.GetItemDefinition(null, path, out definition);
				return definition;
			}, path);
		}

		internal IList<ItemReferenceData> GetReferences(string path) {
			return this.RunServiceFunction(client => {
				ItemReferenceData[] references;
				client.GetItemReferences(null, path, null, out references);
				return references;
			}, path);
		}
		#endregion

		#region IDispose

		public void Dispose() {
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		private void Dispose(bool isDisposing) {
			if (this._isDisposed)
				return;

			if (isDisposing) {
				if (this._client?.State == CommunicationState.Faulted)
					this._client.Abort();
				else
					this._client?.Close();
			}

			this._isDisposed = true;
		}
		~SsrsWebService2010() {
			this.Dispose(false);
		}

		#endregion

		#region Privates
		private readonly ReportingService2010SoapClient _client;

		private bool _isDisposed;

		#endregion

		#region Private Methods

		/// <summary>
		/// Every service call goes through here so WCF errors surface as CrawlerException carrying
		/// the item path or endpoint. A FaultException means the server answered but refused the
		/// item; with allowFaults it yields default(T), which is null for the array results, so
		/// callers must handle null. CommunicationException is never swallowed, even when
		/// allowFaults is set.
		/// </summary>
		private T RunServiceFunction<T>(Func<ReportingService2010SoapClient, T> function, string path, bool allowFaults = false) {
			try {
				return function.Invoke(this._client);
			} catch (FaultException ex) {
				if (allowFaults)
					return default(T);

				throw new CrawlerException(String.Format(CultureInfo.CurrentCulture, Strings.SsrsWebService2010_The_item__0__could_not_be_accessed__This_may_be_a_permission_issue_, path), ex);
			} catch (CommunicationException ex) {
				throw new CrawlerException(String.Format(CultureInfo.CurrentCulture, Strings.SsrsWebService2010_Communication_with_the_Report_Server_failed__This_can_be_due_to_network_issues_or_an_invalid_URI_for_the_web_service__Please_use_the_Report_Server_Settings_to_test_the_connection__URI_used_for_attempted_connection___0_, this._client.Endpoint.Address), ex);
			}
		}

		#endregion
	}
}
