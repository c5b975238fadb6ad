using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Xml.Serialization;
using GarbeNix.UI.ErrorReportingService;

namespace GarbeNix.UI.ErrorReporting
{
    /// <summary>
    /// Builds the error report that the exception dialog copies, previews and submits.
    /// </summary>
    internal static class ErrorReportExtensions
    {
        /// <summary>
        /// The stack traces of the exception and, when <paramref name="includeInnerExceptions"/>,
        /// of each inner exception in turn, each headed by its type and message when
        /// <paramref name="includeTypeAndMessage"/>.
        /// </summary>
        public static string GetUnwoundStackTraces(this Exception exception, bool includeTypeAndMessage, bool includeInnerExceptions)
        {
            if (exception == null)
            {
                throw new ArgumentNullException("exception");
            }

            var builder = new StringBuilder();
            for (var current = exception; current != null; current = includeInnerExceptions ? current.InnerException : null)
            {
                if (includeTypeAndMessage)
                {
                    builder.AppendLine(current.GetType().FullName + ": " + current.Message);
                }

                builder.AppendLine(current.StackTrace ?? string.Empty);
            }

            return builder.ToString();
        }

        /// <summary>
        /// The report for the error service: the exception, the user's description and address, and
        /// the product, its version and the machine it runs on.
        /// </summary>
        public static ErrorMessage GetErrorMessage(this Exception exception, string userText, string emailAddress, Assembly callingAssembly)
        {
            if (exception == null)
            {
                throw new ArgumentNullException("exception");
            }

            if (callingAssembly == null)
            {
                throw new ArgumentNullException("callingAssembly");
            }

            var assemblyName = callingAssembly.GetName();
            return new ErrorMessage
            {
                Product = assemblyName.Name,
                ApplicationVersion = assemblyName.Version.ToString(),
                TimeLogged = DateTime.UtcNow,
                Email = emailAddress,
                FeedBack = userText,
                ErrorType = exception.GetType().FullName,
                ErrorMessage1 = exception.Message,
                ErrorStackTrace = exception.GetUnwoundStackTraces(true, true),
                CurrentDirectory = Environment.CurrentDirectory,
                WorkingSet = Environment.WorkingSet.ToString(CultureInfo.InvariantCulture),
                OSVersion = Environment.OSVersion.VersionString,
                OSVersionNumber = Environment.OSVersion.Version.ToString(),
                OSBitness = Environment.Is64BitOperatingSystem ? "64" : "32",
                LoadedAssemblies = string.Join(Environment.NewLine, AppDomain.CurrentDomain.GetAssemblies().Select(x => x.FullName))
            };
        }

        /// <summary>The report as the XML the service receives.</summary>
        public static string GetXml(this ErrorMessage errorMessage)
        {
            if (errorMessage == null)
            {
                throw new ArgumentNullException("errorMessage");
            }

            using (var writer = new StringWriter(CultureInfo.InvariantCulture))
            {
                new XmlSerializer(typeof(ErrorMessage)).Serialize(writer, errorMessage);
                return writer.ToString();
            }
        }
    }
}
