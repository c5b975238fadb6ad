namespace GarbeNix.LegiTest.Ssas.Helpers
{
    using System;
    using System.Data;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.Security;
    using System.Text;
    using System.Xml;
    using App.Ssas.TestSuiteWizard;
    using Microsoft.AnalysisServices.Xmla;

    /// <summary>
    /// XMLA Helpers
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Xmla", Justification = "Is correct")]
    public static class XmlaHelper
    {
        /// <summary>
        /// Tokens are replaced as plain text, so every occurrence in a template is replaced.
        /// </summary>
        private const string DatabaseIdTokenName = "$$DatabaseId$$";
        private const string CubeIdTokenName = "$$CubeId$$";
        private const string DimensionIdTokenName = "$$DimensionId$$";
        private const string TableIdTokenName = "$$TableId$$";
        private const string ProcessModelTokenName = "$$ProcessModel$$";

        /// <summary>
        /// Processes the database.
        /// </summary>
        /// <param name="serverName">Name of the server.</param>
        /// <param name="databaseId">Id of the database.</param>
        /// <param name="processMode">The process mode.</param>
        /// <param name="useXmla">if set to <c>true</c> then use XMLA method.</param>
        /// <param name="failOnProcessFailure">if set to <c>true</c> fail if the process fails, otherwise return quietly.</param>
        public static void ProcessDatabase(string serverName, string databaseId, string processMode, bool useXmla, bool failOnProcessFailure)
        {
            // useXmla chooses both the template and the escaping, so each value is escaped for the
            // format it is inserted into.
            var query = useXmla
                ? ResourceStrings.XmlaProcessDatabase.Replace(DatabaseIdTokenName, EscapeXml(databaseId))
                    .Replace(ProcessModelTokenName, EscapeXml(processMode))
                : ResourceStrings.JsonProcessDatabase.Replace(DatabaseIdTokenName, EscapeJson(databaseId))
                    .Replace(ProcessModelTokenName, EscapeJson(processMode));
            ProcessXmla(serverName, query, failOnProcessFailure);
        }

        /// <summary>
        /// Processes the cube.
        /// </summary>
        /// <param name="serverName">Name of the server.</param>
        /// <param name="databaseId">Id of the database.</param>
        /// <param name="cubeId">Id of the cube.</param>
        /// <param name="processMode">The process mode.</param>
        /// <param name="failOnProcessFailure">if set to <c>true</c> fail if the process fails, otherwise return quietly.</param>
        public static void ProcessCube(string serverName, string databaseId, string cubeId, string processMode, bool failOnProcessFailure)
        {
            var query = ResourceStrings.XmlaProcessCube.Replace(DatabaseIdTokenName, EscapeXml(databaseId))
                .Replace(CubeIdTokenName, EscapeXml(cubeId))
                .Replace(ProcessModelTokenName, EscapeXml(processMode));
            ProcessXmla(serverName, query, failOnProcessFailure);
        }

        /// <summary>
        /// Processes the dimension.
        /// </summary>
        /// <param name="serverName">Name of the server.</param>
        /// <param name="databaseId">Id of the database.</param>
        /// <param name="dimensionId">Id of the dimension.</param>
        /// <param name="processMode">The process mode.</param>
        /// <param name="failOnProcessFailure">if set to <c>true</c> fail if the process fails, otherwise return quietly.</param>
        public static void ProcessDimension(string serverName, string databaseId, string dimensionId, string processMode, bool failOnProcessFailure)
        {
            var query = ResourceStrings.XmlaProcessDimension.Replace(DatabaseIdTokenName, EscapeXml(databaseId))
                .Replace(DimensionIdTokenName, EscapeXml(dimensionId))
                .Replace(ProcessModelTokenName, EscapeXml(processMode));
            ProcessXmla(serverName, query, failOnProcessFailure);
        }

        /// <summary>
        /// Processes the table.
        /// </summary>
        /// <param name="serverName">Name of the server.</param>
        /// <param name="databaseId">Id of the database.</param>
        /// <param name="tableId">Id of the table.</param>
        /// <param name="processMode">The process mode.</param>
        /// <param name="failOnProcessFailure">if set to <c>true</c> fail if the process fails, otherwise return quietly.</param>
        public static void ProcessTable(string serverName, string databaseId, string tableId, string processMode, bool failOnProcessFailure)
        {
            // Tables are always processed with the JSON template, even though it is sent through
            // the XMLA client.
            var query = ResourceStrings.JsonProcessTable.Replace(DatabaseIdTokenName, EscapeJson(databaseId))
                .Replace(TableIdTokenName, EscapeJson(tableId))
                .Replace(ProcessModelTokenName, EscapeJson(processMode));
            ProcessXmla(serverName, query, failOnProcessFailure);
        }

        private static string EscapeXml(string value)
        {
            // A null id stays null, and string.Replace with a null replacement removes the token,
            // so the template is left with an empty value.
            return value == null ? null : SecurityElement.Escape(value);
        }

        private static string EscapeJson(string value)
        {
            // Backslashes must be doubled before quotes are escaped; otherwise the backslash added
            // for each quote would be doubled too. For example, a"b\ becomes a\"b\\.
            return value?.Replace("\\", "\\\\").Replace("\"", "\\\"");
        }

        /// <summary>
        /// Connects, sends the query, and either turns reported or thrown errors into exceptions or
        /// swallows them, depending on failOnProcessFailure.
        /// </summary>
        private static void ProcessXmla(string serverName, string query, bool failOnProcessFailure)
        {
            var client = new XmlaClient();
            try
            {
                client.Connect(serverName);
                var result = client.Send(query, null);
                // In quiet mode the response is not inspected, so errors the server reports in its
                // reply are ignored.
                if (!failOnProcessFailure)
                {
                    return;
                }

                var errorMessage = ExtractErrorDescription(result);
                if (!string.IsNullOrEmpty(errorMessage))
                {
                    // This IOException is caught by the IOException handler below, which rethrows
                    // it because failOnProcessFailure is true here.
                    throw new IOException(errorMessage);
                }
            }
            catch (XmlaException)
            {
                if (!failOnProcessFailure)
                {
                    return;
                }

                throw;
            }
            catch (IOException)
            {
                if (!failOnProcessFailure)
                {
                    return;
                }

                throw;
            }
            finally
            {
                // Connect may have failed before a connection opened, so Disconnect is called only
                // when the state is Open.
                if (client.GetConnectionState(false) == ConnectionState.Open)
                {
                    client.Disconnect();
                }
            }
        }

        /// <summary>
        /// Gets the error message.
        /// </summary>
        /// <param name="xmlResponse">The XML response.</param>
        /// <returns>The error message if one exists; otherwise string.Empty. </returns>
        internal static string ExtractErrorDescription(string xmlResponse)
        {
            var xmlDocument = new XmlDocument();
            try
            {
                // A response that is not well-formed XML is treated as having no error.
                xmlDocument.LoadXml(xmlResponse);
            }
            catch (XmlException)
            {
                return string.Empty;
            }

            // This matches on the qualified name, so only elements named exactly Error are found,
            // not prefixed ones.
            var xmlNodeList = xmlDocument.GetElementsByTagName("Error");
            if (xmlNodeList.Count == 0)
            {
                return string.Empty;
            }

            var stringBuilder = new StringBuilder();
            foreach (var node in xmlNodeList)
            {
                var attributes = (node as XmlNode)?.Attributes;
                if (attributes != null)
                {
                    // Each description goes on its own line, so the result is never empty once any
                    // Error element is found.
                    stringBuilder.AppendLine(attributes["Description"].Value);
                }
            }

            return stringBuilder.ToString();
        }
    }
}
