namespace GarbeNix.Common.Providers.Ssrs
{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using System.IO;
	using System.Linq;
	using System.Net;
	using System.Security.Principal;
	using System.ServiceModel;
	using System.ServiceModel.Security;
	using System.Text;

	using log4net;

	using GarbeNix.Common.Providers.Ssrs.Helpers;
	using GarbeNix.Common.Providers.Ssrs.ReportExecution2005WebService;

	/// <summary>
	/// Executes SSRS Reports.
	/// </summary>
	public static class SsrsReportExecutor
	{
		/// <summary>
		/// The logger instance.
		/// </summary>
		private static readonly ILog LoggerInstance = LogManager.GetLogger("SsrsReportExecutor");

		/// <summary>
		/// Executes the report.
		/// </summary>
		/// <param name="reportServerAddress">The report server address.</param>
		/// <param name="useNegotiate">if set to <c>true</c> [use negotiate].</param>
		/// <param name="reportPath">The report path.</param>
		/// <returns>The rendered report XML.</returns>
		public static string ExecuteReport(string reportServerAddress, bool useNegotiate, string reportPath)
		{
			return ExecuteReport(reportServerAddress, useNegotiate, reportPath, null);
		}

		/// <summary>
		/// Executes the report.
		/// </summary>
		/// <param name="reportServerAddress">The report server address.</param>
		/// <param name="useNegotiate">if set to <c>true</c> [use negotiate].</param>
		/// <param name="reportPath">The report path.</param>
		/// <param name="parameters">The parameters.</param>
		/// <returns>The rendered report XML.</returns>
		public static string ExecuteReport(
			string reportServerAddress,
			bool useNegotiate,
			string reportPath,
			IEnumerable<SsrsReportParameter> parameters)
		{
			if (string.IsNullOrEmpty(reportServerAddress))
			{
				// An empty string is rejected the same way as null, with ArgumentNullException.
				throw new ArgumentNullException("reportServerAddress");
			}

			if (string.IsNullOrEmpty(reportPath))
			{
				throw new ArgumentNullException("reportPath");
			}

			string address = reportServerAddress.Trim();
			if (address.EndsWith("/ReportService2010.asmx", StringComparison.OrdinalIgnoreCase))
			{
				address = address.Substring(0, address.Length - "/ReportService2010.asmx".Length);
			}
			address = address.TrimEnd(new[] { '/' });
			address += "/ReportExecution2005.asmx";
			var uri = new Uri(address);
			// Negotiate maps to Windows, which allows Kerberos. Otherwise NTLM is used.
			var credentialType = useNegotiate ? HttpClientCredentialType.Windows : HttpClientCredentialType.Ntlm;
			return ExecuteReport(reportPath, parameters, credentialType, uri);
		}

		/// <summary>
		/// Executes the report.
		/// </summary>
		/// <param name="reportPath">The report path.</param>
		/// <param name="parameters">The parameters.</param>
		/// <param name="httpClientCredentialType">Type of the HTTP client credential.</param>
		/// <param name="uri">The URI.</param>
		/// <returns>The report.</returns>
		private static string ExecuteReport(
			string reportPath,
			IEnumerable<SsrsReportParameter> parameters,
			HttpClientCredentialType httpClientCredentialType,
			Uri uri)
		{
			using (var testExecutionClient = HttpClientFactory.CreateNewExecutionClient(uri, httpClientCredentialType))
			{
				try
				{
					Extension[] extensions;
					// A cheap call to test the credential type. If it fails with a security error,
					// the other type is used instead. No further check is made that the swapped
					// type works, and any other exception passes up to the caller.
					testExecutionClient.ListRenderingExtensions(null, out extensions);
				}
				catch (MessageSecurityException)
				{
					// Swap the client credential type and try again.
					httpClientCredentialType = httpClientCredentialType == HttpClientCredentialType.Windows ?
						HttpClientCredentialType.Ntlm :
						HttpClientCredentialType.Windows;
				}
			}

			LoggerInstance.Info(string.Format(CultureInfo.CurrentCulture, "Connecting to URI: {0} using {1} for report: {2}.", uri, httpClientCredentialType, reportPath));
			using (var rs = HttpClientFactory.CreateNewExecutionClient(uri, httpClientCredentialType))
			{
				if (rs.ClientCredentials != null)
				{
					// The call runs as the current process or thread identity, with impersonation
					// allowed on the server side.
					rs.ClientCredentials.Windows.ClientCredential = CredentialCache.DefaultNetworkCredentials;
					rs.ClientCredentials.Windows.AllowedImpersonationLevel = TokenImpersonationLevel.Impersonation;
				}

				byte[] results;
				string extension, encoding, mimeType;
				Warning[] warnings;
				string[] streamIds;

				ServerInfoHeader serverInfo;
				ExecutionInfo executionInfo;
				ExecutionHeader execHeader = rs.LoadReport(null, reportPath, null, out serverInfo, out executionInfo);

				if (parameters != null)
				{
					// Multi-valued parameters are flattened into one ParameterValue for each
					// value, all with the same name. For example, Region=[A,B] becomes two
					// entries.
					var parameterValues = parameters
						.SelectMany(parameter => parameter.Values.Select(value => new ParameterValue { Name = parameter.Name, Value = value }))
						.ToArray();
					// If there are no values, SetExecutionParameters is skipped and the report's
					// own defaults apply.
					if (parameterValues.Length > 0)
					{
						rs.SetExecutionParameters(execHeader, null, parameterValues, null, out executionInfo);
					}
				}

				// Always renders with the XML extension, which is why the bytes are read back as
				// text.
				rs.Render(execHeader, null, "XML", null, out results, out encoding, out mimeType, out extension, out warnings, out streamIds);

				MemoryStream memoryStream = null;
				try
				{
					memoryStream = new MemoryStream(results);
					using (var reader = new StreamReader(memoryStream, Encoding.UTF8))
					{
						// The StreamReader now owns the stream and will dispose it. Setting the
						// local to null stops the finally block from disposing it a second time.
						memoryStream = null;
						// The bytes are decoded as UTF-8 no matter what the returned encoding
						// says. A byte order mark, if present, is still honoured by the
						// StreamReader.
						return reader.ReadToEnd();
					}
				}
				finally
				{
					if (memoryStream != null)
					{
						memoryStream.Dispose();
					}
				}
			}
		}
	}
}
