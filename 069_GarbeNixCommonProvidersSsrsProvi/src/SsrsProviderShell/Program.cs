/*
 * Runs as a command-line tool that requests a license, then expects an RDL file path and a report
 * name. It converts the file with SsrsReaderExt.ReadRdlFile and prints the path of the temporary
 * file that ReadRdlFile returns. Bad arguments, a missing file or any exception print a message
 * and return exit code 1. Success returns 0.
 */
namespace SsrsProviderShell
{
    using GarbeNix.Common.Providers.SsrsProviderShell;
    using GarbeNix.Common.Providers.SsrsProviderShell.Properties;
    using GarbeNix.Common.SoftSecure;
    using GarbeNix.Common.SoftSecure.Client;
    using GarbeNix.Common.Wrappers;
    using System;
    using System.IO;

    /// <summary>
    /// Program entry.
    /// </summary>
    internal class Program
    {
        /// <summary>
        /// Exit code.
        /// </summary>
        private enum ExitCode
        {
            Success = 0,
            Failure = 1
        }

        /// <summary>
        /// Code entry.
        /// </summary>
        /// <param name="args">Arguments.</param>
        /// <returns>Success or failure value.</returns>
        private static int Main(string[] args)
        {
            ClientLicenseManager.CreateInstance(new GarbeNixSoftSecureConstants(), true);
            var timeout = TimeSpan.FromDays(14);
            // The version is the current UTC year followed by ".0.0.0".
            var lowestVersion = new FileVersion($"{DateTime.UtcNow.Year}.0.0.0");
            // The license is requested before any argument check, so even a malformed call makes
            // this request first. Its result is not examined here.
            ClientLicenseManager.Instance.GetLicense("SSRSPS", lowestVersion, DateTime.MinValue, timeout);

            if (args.Length != 2)
            {
                Console.WriteLine(Strings.Program_Main_Invalid_number_of_arguments);
                return (int)ExitCode.Failure;
            }

            var fileName = args[0];
            // File.Exists also returns false for directories and for paths the process cannot
            // access.
            if (!File.Exists(fileName))
            {
                Console.WriteLine(Strings.Program_Main_Invalid_file_specified_);
                return (int)ExitCode.Failure;
            }

            var reportName = args[1];
            try
            {
                // On success, standard output holds only the temporary file path, so a calling
                // process can read it directly.
                Console.WriteLine(SsrsReaderExt.ReadRdlFile(fileName, reportName));
                return (int)ExitCode.Success;
            }
            catch (Exception ex)
            {
                // Load and conversion errors land here, and the full exception text, including the
                // stack trace, is printed.
                Console.WriteLine(ex.ToString());
                return (int)ExitCode.Failure;
            }
        }
    }
}
