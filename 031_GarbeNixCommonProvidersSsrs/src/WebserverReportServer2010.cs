namespace GarbeNix.Common.Providers.Ssrs
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Reflection;
    using System.ServiceModel;
    using Enums;
    using Helpers;
    using Models;
    using Properties;
    using ReportServer2010WebService;
    using EventArgs;

    /// <summary>
    /// This class deals exclusively with the Ssrs Webserver (SharePoint integrated Reporting Services) as a Source.
    /// </summary>
    public class WebserverReportServer2010
    {
        #region -- Private Member Variables --
        private readonly Uri _webserverUri;
        #endregion
        #region -- Public Constructors --

        /// <summary>
        /// The constructor and the only way to set the Uri for Webserver.
        /// </summary>
        /// <param name="webserverUri">The Uri for the used Webserver.</param>
        public WebserverReportServer2010(Uri webserverUri)
        {
            if (webserverUri == null)
            {
                throw new ArgumentNullException("webserverUri");
            }
            _webserverUri = webserverUri;
        }
        #endregion
        #region -- Public Methods --

        /// <summary>
        /// Gets the all the reports from the webserver.
        /// </summary>
        /// <returns>An enumerable containing ReportMetadata objects describing the reports the server contained.</returns>
        public IEnumerable<ReportMetadata> LoadReportsFromServer()
        {
            return LoadReportsFromServer(false);
        }

        /// <summary>
        /// Gets the all the reports, and optionally all the folders, from the webserver.
        /// </summary>
        /// <param name="foldersOnly">Answers the question: Are you only interested in the folderstructure? </param>
        /// <returns>An enumerable containing ReportMetadata objects describing the reports the server contained.</returns>
        public IEnumerable<ReportMetadata> LoadReportsFromServer(bool foldersOnly)
        {
            // The null check can never hold after the constructor, so only a relative Uri reaches
            // the empty result; no client is created in either case.
            if (_webserverUri == null ||
                !_webserverUri.IsAbsoluteUri)
            {
                return Enumerable.Empty<ReportMetadata>();
            }

            // The root folder is seeded with path "/" so the walk starts at the top of the
            // catalog, and the returned list only ever holds this one root, with everything else
            // nested under ChildItems.
            List<ReportMetadata> results = new List<ReportMetadata> { CreateFolder("/", "/") };

            #region Work with a new client

            using (var client = HttpClientFactory.CreateNewClient(_webserverUri))
            {
                // Breadth-first walk: each folder found is queued, so every level of the tree is
                // listed with one call per folder rather than a recursive listing.
                Queue<ReportMetadata> queue = new Queue<ReportMetadata>(results);

                while (queue.Count > 0)
                {
                    ReportMetadata currentFolder = queue.Dequeue();
                    CatalogItem[] reports;

                    try
                    {
                        // The false argument lists only direct children, which is why subfolders
                        // must be queued and visited in turn.
                        client.ListChildren(null, currentFolder.ReportPath, false, out reports);
                    }
                    catch (FaultException)
                    {
                        // A fault on one folder, such as one the caller may not read, leaves that
                        // folder empty and lets the walk go on with the rest.
                        reports = null; //continue list of reports
                    }
                    catch (CommunicationException ex)
                    {
                        // A transport failure ends the whole load, since every later call on the
                        // same client would fail the same way.
                        throw new TargetException(string.Format(CultureInfo.CurrentCulture,
                                                                "Communication with the Report Server failed. This can be due to network issues or an invalid URI for the web service. Please use the Report Server Settings to test the connection. URI used for attempted connection: {0}",
                                                                client.Endpoint.Address),
                                                  ex);
                    }

                    if (reports != null)
                    {
                        // Items typed "Kpi" are dropped before they are mapped, so they never
                        // reach ParseEnum.
                        foreach (CatalogItem item in reports.Where(x => !string.Equals(x.TypeName, "Kpi", StringComparison.OrdinalIgnoreCase)))
                        {
                            var newItem = CreateReportMetadataItem(item);

                            // Folders and sites are always kept and walked, even when foldersOnly
                            // is set, so the folder tree stays complete.
                            if (IsFolder(newItem))
                            {
                                currentFolder.ChildItems.Add(newItem);
                                queue.Enqueue(newItem);
                            }
                            else if (!foldersOnly && ShouldIncludeItem(newItem))
                            {
                                currentFolder.ChildItems.Add(newItem);
                            }
                        }
                    }
                }
            }

            #endregion

            return results;
        }

        /// <summary>
        /// Determines whether the newItem should be included.
        /// </summary>
        /// <param name="newItem">The new item.</param>
        /// <returns>Whether the newItem should be included as a child.</returns>
        private static bool ShouldIncludeItem(ReportMetadata newItem)
        {
            // Resources, linked reports and components are left out of the report list; every
            // other non-folder type is kept.
            if (newItem.ReportServicesItemType == ReportServicesItemType.Resource ||
                newItem.ReportServicesItemType == ReportServicesItemType.LinkedReport ||
                newItem.ReportServicesItemType == ReportServicesItemType.Component)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Determines whether the newItem is a folder.
        /// </summary>
        /// <param name="newItem">The new item.</param>
        /// <returns>Whether this is a folder.</returns>
        private static bool IsFolder(ReportMetadata newItem)
        {
            // A SharePoint site holds items like a folder does, so it is treated as one and
            // walked.
            return newItem.ReportServicesItemType == ReportServicesItemType.Folder ||
                   newItem.ReportServicesItemType == ReportServicesItemType.Site;
        }


        /// <summary>
        /// Tests if there is a connection to webserver Uri.
        /// </summary>
        public WebServiceResultEventArgs TestWebserverConnection()
        {
            // The loop runs at most twice: once with the binding as created and, after a
            // communication failure, once more with NTLM.
            bool tryConnection = true;
            bool switchAuthentication = false;

            WebServiceResultEventArgs webServiceResult = new WebServiceResultEventArgs();

            // The Ntlm change below alters this client's binding only, so it lasts just for this
            // test.
            ReportingService2010SoapClient client = HttpClientFactory.CreateNewClient(_webserverUri);
            try
            {
                while (tryConnection)
                {
                    //set to true first to get into the while
                    tryConnection = false;

                    try
                    {
                        string[] types;
                        // Listing item types is a light call used only to prove that the service
                        // answers.
                        client.ListItemTypes(null, out types);

                        if (types == null)
                        {
                            webServiceResult.IsErrorPresent = true;
                            webServiceResult.ErrorMessage = GarbeNix.Common.Providers.Ssrs.Properties.Strings.CouldntConnectToWebservice;
                        }
                    }
                    catch (EndpointNotFoundException ex)
                    {
                        webServiceResult.ErrorMessage = GarbeNix.Common.Providers.Ssrs.Properties.Strings.CouldntConnectToWebservice;
                        webServiceResult.ExceptionMessage = ex.Message;
                        webServiceResult.IsErrorPresent = true;
                    }
                    catch (FaultException ex)
                    {
                        webServiceResult.ErrorMessage = GarbeNix.Common.Providers.Ssrs.Properties.Strings.CouldntConnectToWebservice;
                        webServiceResult.ExceptionMessage = ex.Message;
                        webServiceResult.IsErrorPresent = true;

                    }
                    catch (CommunicationException ex)
                    {
                        // NOTE Basic authentication works locally via IIS Express, however authentication fails when running against IIS on a remote box.  The below is a partial fix 
                        // shooting in the dark by trying NTLM authentication
                        BasicHttpBinding binding = client.Endpoint.Binding as BasicHttpBinding;

                        // The switch is tried only once and only on a BasicHttpBinding; a second
                        // failure, or another binding, is reported as an error.
                        if (!switchAuthentication &&
                            binding != null)
                        {
                            client.Abort();
                            client = HttpClientFactory.CreateNewClient(_webserverUri);
                            binding = (BasicHttpBinding)client.Endpoint.Binding;
                            binding.Security.Transport.ClientCredentialType = HttpClientCredentialType.Ntlm;
                            binding.Security.Transport.ProxyCredentialType = HttpProxyCredentialType.Ntlm;

                            //We switch the authentication from Basic to NTLM to test
                            switchAuthentication = true;
                            //However, we need to test again to see if this was successful
                            tryConnection = true;
                            // Skips the error report so the retry's result decides the outcome.
                            continue;
                        }

                        switchAuthentication = false;
                        webServiceResult.ErrorMessage = GarbeNix.Common.Providers.Ssrs.Properties.Strings.CouldntConnectToWebservice;
                        webServiceResult.ExceptionMessage = ex.Message;
                        webServiceResult.IsErrorPresent = true;
                    }
                }
            }
            finally
            {
                if (client.State == CommunicationState.Faulted)
                {
                    client.Abort();
                }
                else
                {
                    client.Close();
                }
            }
            // An unchanged result, with IsErrorPresent false, means the service answered.
            return webServiceResult;
        }
        #endregion
        #region -- Private Static Methods --
        private static ReportMetadata CreateReportMetadataItem(CatalogItem item)
        {
            return new ReportMetadata
                {
                    CreatedBy = item.CreatedBy,
                    CreatedDate = item.CreationDate,
                    ModifiedBy = item.ModifiedBy,
                    ModifiedDate = item.ModifiedDate,
                    ReportDescription = item.Description,
                    ReportId = item.ID,
                    ReportName = item.Name,
                    ReportPath = item.Path,
                    ReportServicesItemType = ReportDeployment2010Provider.ParseEnum(item.TypeName)
                };
        }

        private static ReportMetadata CreateFolder(string folderName, string folderPath)
        {
            return new ReportMetadata
                {
                    ReportName = folderName,
                    ReportPath = folderPath,
                    ReportServicesItemType = ReportServicesItemType.Folder
                };
        }


        #endregion
    }
}
