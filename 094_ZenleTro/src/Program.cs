/*
 * Checks for, downloads and installs an update of one product named in the application
 * configuration. Main first sets up the product list, then Start parses the switches and matches
 * the product code against that list. Start then reads the installed version from the registry
 * when none is given, gets a license activation key, asks UpdateChecker for a newer release,
 * downloads it through DownloadUpdate and runs it with msiexec through StartUpdate. Each failing
 * step prints a message and returns, so later steps run only after earlier ones succeed.
 * Exceptions that no step handles reach Main's catch.
 */
using Mono.Options;
using GarbeNix.Common.SoftSecure;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.Common.Wrappers;
using GarbeNix.SoftwareUpdater;
using ZenleTro;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using static ConsoleWriter;

internal sealed class Program
{
    /// <summary>
    /// Holds the deferred sequence from GetAppsToOverride. Because that method is an iterator, the
    /// configuration section is read when the query in Start enumerates it, not at assignment, so
    /// configuration errors surface inside Main's try.
    /// </summary>
    private static IEnumerable<ApplicationEntry> overrides;

    private static void Main(string[] args)
    {
        try
        {
            overrides = GetAppsToOverride();
            Start(args);
        }
        catch (Exception ex)
        {
            Output();
            Output(ConsoleColor.Red, "Critical Failure!\r");
            Output(ex.Message);
            Output(ex.GetType().Name);
            Output(ex.StackTrace);
        }
    }

    private static void Start(string[] args)
    {
        // These locals are filled by the option callbacks below. No option writes productVersion,
        // so it starts null and the license lookup further down always runs.
        string productCode = null, version = null, pathToExe = null, outputPath = null, productVersion = null, downloadPath = null;
        bool restart = false, isHelp = false;

        // A name ending in "=" requires a value, given in the /name:value or name=value form. Any
        // value given to restart sets it true, so "/restart:no" also counts as a restart request.
        // The installerargs value becomes the msiexec log path used in StartUpdate.
        var options = new OptionSet
        {
            {"productcode=", a => productCode = a },
            {"productversion=", a => version = a },
            {"pathtoexe=", a => pathToExe = a },
            {"downloadpath=", a => downloadPath = a },
            {"restart=", a => restart = a != null },
            {"installerargs=", a => outputPath = a },
            {"help", a => isHelp = a != null },
        };

        // Parse returns the arguments it did not recognise; they are dropped here.
        options.Parse(args);



        // The prompt repeats until a non-empty, trimmed code is typed. It is skipped for /help,
        // which then prints usage without needing a code.
        if (string.IsNullOrEmpty(productCode) && !isHelp)
        {
            Output(ConsoleColor.Yellow, "Type in the product code to check for an update for:");
            while (string.IsNullOrEmpty(productCode))
            {
                productCode = Console.ReadLine().Trim();
            }
        }


        if (isHelp)
        {
            PrintHelp();
            return;
        }

        // When no path is given, the directory of the running assembly is used. The path is only
        // checked for existence and used as the fallback download directory.
        if (string.IsNullOrEmpty(pathToExe))
        {
            pathToExe = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        }

        if (!Directory.Exists(pathToExe))
        {
            Output(ConsoleColor.Red, string.Format(CultureInfo.InvariantCulture, "Path does not exist - {0}", pathToExe));
            return;
        }

        // The first configured entry whose ProductCode matches, ignoring case, is chosen; for
        // example "abc" matches "ABC".
        ApplicationEntry app = (from a in overrides
                                where a.ProductCode.Equals(productCode, StringComparison.OrdinalIgnoreCase)
                                select a).FirstOrDefault();

        if (app == null)
        {
            Output(ConsoleColor.Red, string.Format(CultureInfo.InvariantCulture, "The Product code '{0}' is not supported by the GarbeNix Updater", productCode));
            return;
        }

        if (version == null)
        {
            Output(ConsoleColor.White, string.Format("Checking Installed Version of {0}", app.Name));
            var latestVersion = RegistryHelper.FindLatestVersion(app.Name);
            if (latestVersion == null)
            {
                Output(ConsoleColor.White, string.Format(CultureInfo.InvariantCulture, "Installation of {0} not found.", app.Name));
                version = "0.0.0.1";
            }
            else
            {
                version = latestVersion.Version;
            }

        }

        if (string.IsNullOrWhiteSpace(productVersion))
        {
            var license = GetLicense(productCode, version);

            // The ?. operator makes a null license and an empty key end the run in the same way.
            if (string.IsNullOrEmpty(license?.ActivationKey))
            {
                Output(ConsoleColor.Red, string.Format(CultureInfo.InvariantCulture, "License not found for {0}", app.Name));
                return;
            }
            else
            {
                productVersion = license.ActivationKey;
            }
        }


        var checker = new UpdateChecker();
        Output(ConsoleColor.White, string.Format(
            CultureInfo.InvariantCulture,
            "Checking for an update of {0} version {1}", app.Name, (version == "0.0.0.1") ? "?" : version));
        AppUpdate update = null;
        // Only UpdateAdvisorException is handled here; any other exception from the check goes to
        // Main. An AccountOverLimit result replaces the generic message.
        try
        {
            update = checker.CheckForUpdate(productCode, version);
        }
        catch (GarbeNix.Common.SoftSecure.Client.UpdateAdvisorException ex)
        {
            string message = string.Format(CultureInfo.InvariantCulture, "Failed to check for an update.  Error: {0}", ex.Message);
            if (ex.Result == GarbeNix.Common.SoftSecure.Model.AdvisorResult.AccountOverLimit)
            {
                message = "You have checked for updates an excessive number of times. We have blocked you from further checks.  Please check for updates directly on Garbenix.com";
            }
            Output(ConsoleColor.Red, message);
            return;
        }


        // A null update means the server reported no newer release.
        if (update != null)
        {
            Output(ConsoleColor.White, string.Format(CultureInfo.InvariantCulture,
                "Newer version for {0} found.  New Version {1}.", app.Name, update.Version.ReleaseVersion));
        }
        else
        {
            Output(ConsoleColor.Yellow, "No updates found!");
            return;
        }

        // Files go to downloadPath when given, otherwise to pathToExe. An empty result means the
        // download failed, and DownloadUpdate has already printed why.
        string installerPath = DownloadUpdate(update, string.IsNullOrEmpty(downloadPath) ? pathToExe : downloadPath, productCode, productVersion);
        if (string.IsNullOrEmpty(installerPath))
            return;

        // In restart mode the installer is downloaded but not run; its path is printed so a caller
        // can start it later.
        if (restart)
        {
            Output(ConsoleColor.Yellow, "Restart requested.  The path to the update application is here: {0}", installerPath);
            return;
        }

        // The installer file is deleted only after msiexec exits with code 0. A failed delete that
        // throws IOException is reported but does not stop the program.
        if (!StartUpdate(installerPath, outputPath))
            return;

        try
        {
            File.Delete(installerPath);
        }
        catch (IOException ex)
        {
            Output(ConsoleColor.Red, string.Format(CultureInfo.InvariantCulture, "Failed to delete file:{0}. Error:{1}", installerPath, ex.Message));
        }

    }

    /// <summary>
    /// Starts the msi installer of the update.
    /// </summary>
    private static bool StartUpdate(string installerPath, string outputPath)
    {
        // The log arguments are added only when outputPath's directory exists. A bare file name
        // gives an empty directory name, which fails the check and prints the warning instead.
        if (File.Exists(installerPath))
        {
            string logParam = string.Empty;
            if (!string.IsNullOrEmpty(outputPath))
            {
                if (Directory.Exists(Path.GetDirectoryName(outputPath)))
                {
                    logParam = string.Format(CultureInfo.InvariantCulture, "/qn /L*v \"{0}\"", outputPath.Replace("\"", string.Empty));
                }
                else
                {
                    Output(ConsoleColor.Yellow, string.Format(CultureInfo.InvariantCulture, "Output Path does not exist - {0}", outputPath));
                }
            }

            // The full command becomes -i "installer" followed by the log arguments, if any.
            // Without them, msiexec runs with its default interface.
            ProcessStartInfo startInfo = new ProcessStartInfo(@"msiexec", string.Format(
                CultureInfo.InvariantCulture, @"-i ""{0}"" {1}", installerPath, logParam));

            startInfo.CreateNoWindow = true;

            Output(ConsoleColor.White, string.Format(CultureInfo.InvariantCulture, "Executing - \"{0}\"", installerPath));
            var process = Process.Start(startInfo);

            // The call blocks until msiexec ends. A nonzero exit code makes this method return
            // false, so Start keeps the installer file.
            process.WaitForExit();

            if (process.ExitCode != 0)
            {
                Output(ConsoleColor.Red, string.Format(CultureInfo.InvariantCulture, "Installer exited with error: {0}. Code: {1}", installerPath, process.ExitCode));

                if (string.IsNullOrEmpty(logParam))
                {
                    Output(ConsoleColor.White, "No log file specified, log will be named the same as msi with a txt extension. Pass the /log:path as arguments to set your path.");
                }

                return false;
            }


            Output(ConsoleColor.White, string.Format(CultureInfo.InvariantCulture, "{0} deleted.", installerPath));

        }
        else
        {
            Output(ConsoleColor.Red, string.Format(CultureInfo.InvariantCulture, "Downloaded installer not found: {0}", installerPath));
            return false;
        }

        return true;
    }

    /// <summary>
    /// Download the update file
    /// </summary>
    private static string DownloadUpdate(AppUpdate update, string localDir, string productCode, string version)
    {
        string fileUrl;


        // Only the path part of the release's download URL is used. After "&amp;" and "&;" are
        // removed, it is passed as the PCode query value to the configured UpdateServerUrl. The
        // version argument here is the license key passed in by Start.
        string downloadPath =
            update.Version.DownloadUrl.AbsolutePath.
            Replace("&amp;", string.Empty).Replace("&;", string.Empty);
        string serverUri = ConfigurationManager.AppSettings["UpdateServerUrl"];
        fileUrl = string.Format(CultureInfo.InvariantCulture, "{0}?ProductCode={1}&Version={2}&PCode={3}", serverUri, productCode, version, downloadPath);

        // The file name is the text after the last '/' in the whole URL, including the query. With
        // PCode "/files/a.msi", that slash lies inside PCode, so the name is "a.msi".
        var fileName = fileUrl.Substring(fileUrl.LastIndexOf('/') + 1);


        string localFilePath = Path.Combine(localDir, fileName);

        try
        {
            var downloader = new Downloader();
            downloader.DownloadProgressChanged += Downloader_DownloadProgressChanged;
            Output(ConsoleColor.White, string.Format(CultureInfo.InvariantCulture, "Downloading file: {0} to directory: {1}", fileUrl, localFilePath));
            downloader.DownloadFile(fileUrl, localFilePath);
            Output(ConsoleColor.White, string.Format(CultureInfo.InvariantCulture, "Download complete. LocalPath: {0}", localFilePath));
        }
        catch (Exception ex)
        {
            Output(ConsoleColor.Red, string.Format(CultureInfo.InvariantCulture, "Failed to download file: {0} to directory: {1}. Error:{2}", fileUrl, localFilePath, ex.Message));
            return string.Empty;
        }

        return localFilePath;
    }

    /// <summary>
    /// Writes the download progress to the console.
    /// </summary>
    private static void Downloader_DownloadProgressChanged(object sender, DownloadProgressEventArgs e)
    {
        // The trailing \r returns the cursor so that each report overwrites the previous one. The
        // byte total is shown in MB; for example, 5242880 bytes gives 5.00.
        Console.Write("Download progress: {0}% of {1:0.00} MB...\r",
       e.ProgressPercentage, (e.TotalBytesToReceive / 1024.0 / 1024.0));
    }

    /// <summary>
    /// The list of application names and codes, read from the configuration file.
    /// </summary>
    private static IEnumerable<ApplicationEntry> GetAppsToOverride()
    {
        // If the section is missing or is not an ApplicationSet, the sequence is empty, and every
        // product code is then reported as unsupported.
        var setting =
        ConfigurationManager.GetSection("ApplicationSet") as
        ApplicationSet;
        if (setting != null)
        {
            foreach (ApplicationElement element in setting.Applications)
            {
                yield return new ApplicationEntry(element.ProductCode, element.Name);
            }
        }
    }

    /// <summary>
    /// Prints the help menu.
    /// </summary>
    private static void PrintHelp()
    {
        Output("Usage: ZenleTro /command:parameter");
        Output(Environment.NewLine + "Commands:");

        Output(ConsoleColor.Gray, "  /productcode");
        Output("       The product code that is assigned to the application" + Environment.NewLine +
               "       on the PW website.");

        Output(ConsoleColor.Gray, "  /productversion");
        Output("       Server checks your version.  You must pass in the license for the version" + Environment.NewLine +
               "       you want to check. This would be in the form UUUUU-##-###-##-#-####-##-##-##" + Environment.NewLine +
               "       that is emailed to you.");

        Output(ConsoleColor.Gray, "  /pathtoexe");
        Output("       Path to your executable if different than where this file resides. If not specified" + Environment.NewLine +
               "       we will try to find a version in the registry.");

        Output(ConsoleColor.Gray, "  /downloadpath");
        Output("       Directory where the update file will be downloaded, if this is not specified," + Environment.NewLine +
               "       the file will be downloaded to the current working directory");

        Output(ConsoleColor.Gray, "  /restart");
        Output("       If set, this will result in the file only being downloaded and not started if found" + Environment.NewLine +
               "       The uninstalling application needs to start this program then so the uninstaller" + Environment.NewLine +
               "       can quit and then this can start and will install the update.");
        Output(ConsoleColor.Gray, "       path for the calling programming from the host.");
    }

    /// <summary>
    /// Checks the licensing server to determine if this license is valid.
    /// </summary>
    private static LicenseDetails GetLicense(string productCode, string version)
    {
        // The license manager instance is created again before each lookup. The version string is
        // parsed into a FileVersion for the query.
        ClientLicenseManager.CreateInstance(new GarbeNixSoftSecureConstants());
        var result = ClientLicenseManager.Instance.GetLicense(productCode, new FileVersion(version));

        return result;

    }
}
