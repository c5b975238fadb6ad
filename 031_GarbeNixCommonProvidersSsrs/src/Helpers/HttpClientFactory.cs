using System;
using System.Net;
using System.Security.Principal;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Text;
using GarbeNix.Common.Providers.Ssrs.ReportServer2010WebService;
using GarbeNix.Common.Providers.Ssrs.ReportExecution2005WebService;
namespace GarbeNix.Common.Providers.Ssrs.Helpers {
    /// <summary>
    ///     Encapsulates the ability to create the client object, which includes setting security, endpoints, etc.
    ///     This is shared because multiple areas of the application require the same functionality.
    /// </summary>
    internal static class HttpClientFactory {
        /// <summary>
        ///     Creates a http client to use using the specified endpoint.
        /// </summary>
        /// <param name="endpointUri">The endpoint URI to use.</param>
        /// <returns>A object representing the webservice call.</returns>
        /// <exception cref="ArgumentNullException">Thrown when the <paramref name="endpointUri" /> is <see langword="null" />.</exception>
        /// <exception cref="InvalidOperationException">Thrown when the Uri scheme is an unknown security Uri.</exception>
        /// <exception cref="ArgumentOutOfRangeException">Thrown when the security mode enumeration is less than zero or greater than four.</exception>
        /// <exception cref="InvalidEnumArgumentException">Thrown when the message credential is not Certificate, IssuedToken, UserName, or Windows or when the http credential is not Basic, Certificate, Digest, Negotiate, or Windows when the Uri scheme is an https or http Uri.</exception>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification="This client creation method is used by subsequent methods and they are responsible for disposing the object that they have request be created.")]
        internal static ReportingService2010SoapClient CreateNewClient(Uri endpointUri) {
            // Validate our parameters.
            if(endpointUri == null)
                throw new ArgumentNullException("endpointUri");

            // Call the operation with our default values.
            return CreateNewClient(endpointUri, HttpClientCredentialType.Ntlm);
        }

        /// <summary>
        ///     Creates a http client to use using the specified endpoint:behavior.
        /// </summary>
        /// <param name="endpointUri">The endpoint URI to use.</param>
        /// <param name="httpClientCredentialType">Type of the http client credential.</param>
        /// <returns>A object representing the webservice call.</returns>
        /// <exception cref="ArgumentNullException">Thrown when the <paramref name="endpointUri" /> is <see langword="null" />.</exception>
        /// <exception cref="InvalidOperationException">Thrown when the Uri scheme is an unknown security Uri.</exception>
        /// <exception cref="ArgumentOutOfRangeException">Thrown when the security mode enumeration is less than zero or greater than four.</exception>
        /// <exception cref="InvalidEnumArgumentException">Thrown when the message credential is not Certificate, IssuedToken, UserName, or Windows or when the http credential is not Basic, Certificate, Digest, Negotiate, or Windows when the Uri scheme is an https or http Uri.</exception>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification="This client creation method is used by subsequent methods and they are responsible for disposing the object that they have request be created.")]
        internal static ReportingService2010SoapClient CreateNewClient(Uri endpointUri, HttpClientCredentialType httpClientCredentialType) {
            // Validate our parameters.
            if(endpointUri == null)
                throw new ArgumentNullException("endpointUri");

            // Configure the endpoint.  Allow basic web user credentials when
            // not using secure HTTPS, that way we can pass user credentials.
            // Otherwise use windows passed credentials.
            var useSecureTransport = String.Compare(endpointUri.Scheme, "https", StringComparison.OrdinalIgnoreCase) == 0;
            // Plain HTTP uses TransportCredentialOnly so credentials can still be sent, and HTTPS
            // uses full Transport security.
            var basicHttpBinding = new BasicHttpBinding(useSecureTransport ? BasicHttpSecurityMode.Transport : BasicHttpSecurityMode.TransportCredentialOnly) {
                CloseTimeout = new TimeSpan(0, 1, 0),
                OpenTimeout = new TimeSpan(0, 1, 0),
                ReceiveTimeout = new TimeSpan(0, 1, 0),
                SendTimeout = new TimeSpan(0, 1, 0),
                AllowCookies = false,
                BypassProxyOnLocal = false,
                HostNameComparisonMode = System.ServiceModel.HostNameComparisonMode.StrongWildcard,
                MaxBufferSize = Int32.MaxValue - 1,
                MaxBufferPoolSize = 524288,
                MaxReceivedMessageSize = Int32.MaxValue - 1,
                MessageEncoding = WSMessageEncoding.Text,
                TextEncoding = Encoding.UTF8,
                TransferMode = TransferMode.Buffered,
                UseDefaultWebProxy = true
            };
            // The string and array reader quotas match the very large message size, so large
            // string elements and byte arrays in a response can be read.
            basicHttpBinding.ReaderQuotas.MaxDepth = 32;
            basicHttpBinding.ReaderQuotas.MaxStringContentLength = Int32.MaxValue - 1;
            basicHttpBinding.ReaderQuotas.MaxArrayLength = Int32.MaxValue - 1;
            basicHttpBinding.ReaderQuotas.MaxBytesPerRead = 4096;
            basicHttpBinding.ReaderQuotas.MaxNameTableCharCount = 16384;
            // This repeats the mode given to the constructor, so both places must change together.
            basicHttpBinding.Security.Mode = useSecureTransport ? BasicHttpSecurityMode.Transport : BasicHttpSecurityMode.TransportCredentialOnly;
            // The default overload passes Ntlm, and the Windows credentials set below supply the
            // identity.
            basicHttpBinding.Security.Transport.ClientCredentialType = httpClientCredentialType;
            basicHttpBinding.Security.Transport.ProxyCredentialType = HttpProxyCredentialType.None;
            basicHttpBinding.Security.Transport.Realm = String.Empty;
            // The message credential type has no effect in Transport or TransportCredentialOnly
            // mode.
            basicHttpBinding.Security.Message.ClientCredentialType = BasicHttpMessageCredentialType.UserName;

            var endpointAddress = new EndpointAddress(endpointUri);
            var client = new ReportingService2010SoapClient(basicHttpBinding, endpointAddress);
            // This replaces the address with an equal one already set by the constructor.
            client.Endpoint.Address = new EndpointAddress(endpointUri);

            // Make sure the client has credentials.
            if(client.ClientCredentials != null) {
                // The credentials of the current process identity are used; no explicit user name
                // or password is set on this client.
                client.ClientCredentials.Windows.ClientCredential = CredentialCache.DefaultNetworkCredentials;
                client.ClientCredentials.Windows.AllowedImpersonationLevel = TokenImpersonationLevel.Impersonation;
            }

            // Return the value found.
            return client;
        }

        /// <summary>
        ///     Creates a http client to use using the specified endpoint:behavior.
        /// </summary>
        /// <param name="endpointUri">The endpoint URI to use.</param>
        /// <returns>A object representing the webservice call.</returns>
        /// <exception cref="ArgumentNullException">Thrown when the <paramref name="endpointUri" /> is <see langword="null" />.</exception>
        /// <exception cref="InvalidOperationException">Thrown when the Uri scheme is an unknown security Uri.</exception>
        /// <exception cref="ArgumentOutOfRangeException">Thrown when the security mode enumeration is less than zero or greater than four.</exception>
        /// <exception cref="InvalidEnumArgumentException">Thrown when the message credential is not Certificate, IssuedToken, UserName, or Windows or when the http credential is not Basic, Certificate, Digest, Negotiate, or Windows when the Uri scheme is an https or http Uri.</exception>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification="This client creation method is used by subsequent methods and they are responsible for disposing the object that they have request be created.")]
        internal static ReportExecutionServiceSoapClient CreateNewExecutionClient(Uri endpointUri) {
            // Validate our parameters.
            if(endpointUri == null)
                throw new ArgumentNullException("endpointUri");

            // Call the operation with our default values.
            return CreateNewExecutionClient(endpointUri, HttpClientCredentialType.Ntlm);
        }

        /// <summary>
        ///     Creates a http client to use using the specified endpoint:behavior.
        /// </summary>
        /// <param name="endpointUri">The endpoint URI to use.</param>
        /// <param name="httpClientCredentialType">Type of the http client credential.</param>
        /// <returns>A object representing the webservice call.</returns>
        /// <exception cref="ArgumentNullException">Thrown when the <paramref name="endpointUri" /> is <see langword="null" />.</exception>
        /// <exception cref="InvalidOperationException">Thrown when the Uri scheme is an unknown security Uri.</exception>
        /// <exception cref="ArgumentOutOfRangeException">Thrown when the security mode enumeration is less than zero or greater than four.</exception>
        /// <exception cref="InvalidEnumArgumentException">Thrown when the message credential is not Certificate, IssuedToken, UserName, or Windows or when the http credential is not Basic, Certificate, Digest, Negotiate, or Windows when the Uri scheme is an https or http Uri.</exception>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification="This client creation method is used by subsequent methods and they are responsible for disposing the object that they have request be created.")]
        internal static ReportExecutionServiceSoapClient CreateNewExecutionClient(Uri endpointUri, HttpClientCredentialType httpClientCredentialType) {
            // Validate our parameters.
            if(endpointUri == null)
                throw new ArgumentNullException("endpointUri");

            // Configure the endpoint.  Allow basic web user credentials when
            // not using secure HTTPS, that way we can pass user credentials.
            // Otherwise use windows passed credentials.
            var useSecureTransport = String.Compare(endpointUri.Scheme, "https", StringComparison.OrdinalIgnoreCase) == 0;
            // This mirrors CreateNewClient exactly, so changes to one binding must also be made in
            // the other.
            var basicHttpBinding = new BasicHttpBinding(useSecureTransport ? BasicHttpSecurityMode.Transport : BasicHttpSecurityMode.TransportCredentialOnly) {
                CloseTimeout = new TimeSpan(0, 1, 0),
                OpenTimeout = new TimeSpan(0, 1, 0),
                ReceiveTimeout = new TimeSpan(0, 1, 0),
                SendTimeout = new TimeSpan(0, 1, 0),
                AllowCookies = false,
                BypassProxyOnLocal = false,
                HostNameComparisonMode = System.ServiceModel.HostNameComparisonMode.StrongWildcard,
                MaxBufferSize = Int32.MaxValue - 1,
                MaxBufferPoolSize = 524288,
                MaxReceivedMessageSize = Int32.MaxValue - 1,
                MessageEncoding = WSMessageEncoding.Text,
                TextEncoding = Encoding.UTF8,
                TransferMode = TransferMode.Buffered,
                UseDefaultWebProxy = true
            };
            // These are the same reader quotas as the management client, including the
            // large string and array limits.
            basicHttpBinding.ReaderQuotas.MaxDepth = 32;
            basicHttpBinding.ReaderQuotas.MaxStringContentLength = Int32.MaxValue - 1;
            basicHttpBinding.ReaderQuotas.MaxArrayLength = Int32.MaxValue - 1;
            basicHttpBinding.ReaderQuotas.MaxBytesPerRead = 4096;
            basicHttpBinding.ReaderQuotas.MaxNameTableCharCount = 16384;
            // As in CreateNewClient, this repeats the security mode given to the constructor.
            basicHttpBinding.Security.Mode = useSecureTransport ? BasicHttpSecurityMode.Transport : BasicHttpSecurityMode.TransportCredentialOnly;
            // The default overload passes Ntlm here as well.
            basicHttpBinding.Security.Transport.ClientCredentialType = httpClientCredentialType;
            basicHttpBinding.Security.Transport.ProxyCredentialType = HttpProxyCredentialType.None;
            basicHttpBinding.Security.Transport.Realm = String.Empty;
            // As in CreateNewClient, this message credential type is unused in transport-only
            // security.
            basicHttpBinding.Security.Message.ClientCredentialType = BasicHttpMessageCredentialType.UserName;

            // The address is built twice, as in CreateNewClient.
            var endpointAddress = new EndpointAddress(endpointUri);
            var client = new ReportExecutionServiceSoapClient(basicHttpBinding, endpointAddress);
            // This reassigns an equal address to the endpoint.
            client.Endpoint.Address = new EndpointAddress(endpointUri);

            // Make sure the client has credentials.
            if(client.ClientCredentials != null) {
                // Impersonation lets the report server act as the caller for that caller's own
                // resources.
                client.ClientCredentials.Windows.ClientCredential = CredentialCache.DefaultNetworkCredentials;
                client.ClientCredentials.Windows.AllowedImpersonationLevel = TokenImpersonationLevel.Impersonation;
            }

            // Return the value found.
            return client;
        }
    }
}
