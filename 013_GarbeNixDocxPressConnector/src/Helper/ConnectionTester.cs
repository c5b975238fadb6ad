/*
 * Checks a host address by asking the host for its data services address, then asking that address
 * for a feature identifier that must equal a fixed GUID. TestConnection runs the host step first,
 * and the data services step runs only when the host step produced a non-blank address. Failures
 * are collected as localized messages rather than thrown. The outcome is a ConnectionTestResult
 * carrying either a ConnectorConfiguration with both URIs or the list of error messages.
 */
using GarbeNix.DocxPressConnector.Properties;
using GarbeNix.LegiTest.TestResults.ClientApi;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace GarbeNix.DocxPressConnector.Helper
{
    public static class ConnectionTester
    {
        /// <summary>
        /// The feature identifier a data service must report; any other value fails the check,
        /// including Guid.Empty, which a 404 below turns into.
        /// </summary>
        private static readonly Guid CarbonDataProviderFeatureId = new Guid("588421B3-9B34-4DAA-902C-FD945F77C88D");

        public static ConnectionTestResult TestConnection(String hostAddress)
        {
            var errors = new List<String>();

            #region Initialize

            String dataServicesAddress = null;

            #region Host URI

            Uri hostAddressUri;

            if (Uri.TryCreate(hostAddress, UriKind.Absolute, out hostAddressUri))
            {
                try
                {
                    // If the host answers with an empty or blank address, the data services
                    // section below is skipped and no error is added, so the result can be valid
                    // with a null DataServicesUri.
                    dataServicesAddress = WebMethodInvoker.Get<String>(hostAddress + "/api/DocxPress/settings/dataservices");
                }
                catch (System.Net.WebException webEx)
                {
                    var httpResponse = webEx.Response as System.Net.HttpWebResponse;

                    if (httpResponse != null && httpResponse.StatusCode == System.Net.HttpStatusCode.NotFound)
                    {
                        dataServicesAddress = hostAddress + (hostAddress.EndsWith("/", StringComparison.Ordinal) ? "DocxPressServerDataServices/" : "/DocxPressServerDataServices/");
                    }
                    else
                    {
                        errors.Add(String.Format(CultureInfo.CurrentCulture, Strings.SetupControlViewModel_TestConnection_While_attempting_connection_to_the_host___0_, webEx.Message));
                    }
                }
                catch (Exception ex)
                {
                    errors.Add(String.Format(CultureInfo.CurrentCulture, Strings.SetupControlViewModel_TestConnection_While_attempting_connection_to_the_host___0_, ex.Message));
                }
            }
            else
            {
                errors.Add(Strings.SetupControlViewModel_The_host_address_specified_was_not_a_valid_URL_);
            }

            #endregion Host URI

            #region Data Services URI

            Uri dataServicesAddressUri = null;

            if (!String.IsNullOrWhiteSpace(dataServicesAddress))
            {
                if (Uri.TryCreate(dataServicesAddress, UriKind.Absolute, out dataServicesAddressUri))
                {
                    try
                    {
                        Guid providerFeatureId;

                        try
                        {
                            providerFeatureId = WebMethodInvoker.Get<Guid>(dataServicesAddress + "/identification/featureId");
                        }
                        catch (System.Net.WebException webEx)
                        {
                            var httpResponse = webEx.Response as System.Net.HttpWebResponse;

                            if (httpResponse != null && httpResponse.StatusCode == System.Net.HttpStatusCode.NotFound)
                            {
                                // A 404 here counts as an unknown identifier, so the user sees the
                                // 'not a data service' message instead of the generic connection
                                // error; other web errors rethrow to the outer catch.
                                providerFeatureId = Guid.Empty;
                            }
                            else
                            {
                                throw;
                            }
                        }

                        if (providerFeatureId != CarbonDataProviderFeatureId)
                        {
                            errors.Add(Strings.SetupControlViewModel_The_specified_data_services_URL_did_not_point_to_a_DOC_xPress_Server_data_service_);
                        }
                    }
                    catch (Exception ex)
                    {
                        errors.Add(String.Format(CultureInfo.CurrentCulture, Strings.SetupControlViewModel_While_attemption_connection_to_the_data_services___0_, ex.Message));
                    }
                }
                else
                {
                    errors.Add(Strings.SetupControlViewModel_The_data_services_address_specified_was_not_a_valid_URL_);
                }
            }

            #endregion Data Services URI

            #endregion Initialize

            // Success only when no step recorded an error; the configuration then carries both
            // parsed URIs while its four search flags keep their default false values.
            return
                !errors.Any()
                    ? new ConnectionTestResult(new ConnectorConfiguration { HostUri = hostAddressUri, DataServicesUri = dataServicesAddressUri })
                    : new ConnectionTestResult(errors);
        }
    }

    public class ConnectionTestResult
    {
        public ConnectorConfiguration Configuration { get; private set; }

        public Boolean IsValid { get; private set; }

        public IList<String> ErrorMessages { get; private set; }

        /// <summary>
        /// Success result: IsValid is true and ErrorMessages is an empty list, so callers can
        /// enumerate it without a null check.
        /// </summary>
        public ConnectionTestResult(ConnectorConfiguration configuration)
        {
            this.Configuration = configuration;

            this.IsValid = true;
            this.ErrorMessages = new List<String>();
        }

        /// <summary>
        /// Failure result: Configuration stays null and the messages are copied into a new list, so
        /// later changes to the source sequence don't show here.
        /// </summary>
        public ConnectionTestResult(IEnumerable<String> errorMessages)
        {
            if (errorMessages == null)
            {
                throw new ArgumentNullException("errorMessages");
            }

            this.ErrorMessages = new List<String>(errorMessages);
            this.IsValid = false;
        }
    }
}
