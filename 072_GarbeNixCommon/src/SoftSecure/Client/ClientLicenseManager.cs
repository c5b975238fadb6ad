namespace GarbeNix.Common.SoftSecure.Client
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Diagnostics;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Security.Cryptography;
    using System.Threading;
    using Helper;
    using Model;
    using Wrappers;
    using Properties;

    /// <remarks>
    /// Implements a singleton interface around a service that manages every license that is on the machine.  On
    /// startup, a separate thread synchronizes the local licenses with any online updates that might have happened
    /// since the last time a license was used.
    /// 
    /// The lists of valid licenses are kept in a shared state under lock, so requesting state before the
    /// synchronization completes is safe since the lock is held while the licenses are loaded.
    /// </remarks>
    public sealed class ClientLicenseManager : IDisposable, IComparer<LicenseDetails>, IClientLicenseManager
    {
        /// <summary>
        ///   A private static logging class that will only output debug logging data to log files under the following
        ///   conditions:
        /// 
        ///     1. This library was compiled with support for debug logging (SS_DEBUG_LOGGING compilation symbol).
        /// 
        ///     2. The current environment can successfully write to a directory under %ApplicationData%
        /// 
        /// </summary>
        [System.ComponentModel.Localizable(false)]
        private class ClientLicenseManagerDebugLog
        {
            static readonly object LogWriteLock = new object();

            static readonly string LogLocation = string.Concat(
                Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                @"\GarbeNix\Log\");

            /// <summary>
            /// Each log instance writes its own file, named by UTC time, process id and thread id.
            /// This keeps concurrent processes apart; the static lock serializes writers within the
            /// process.
            /// </summary>
            readonly string logFileForProcess =
                LogLocation
                + DateTime.UtcNow.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture)
                + "."
                + Process.GetCurrentProcess().Id
                + "."
                + Thread.CurrentThread.ManagedThreadId
                + ".log";

            /// <summary>
            /// When SS_DEBUG_LOGGING is not defined, the compiler removes every call, including
            /// evaluation of its arguments. This is why calls work even before debugLog is
            /// assigned.
            /// </summary>
            [Conditional("SS_DEBUG_LOGGING")]
            public void LogText([System.ComponentModel.Localizable(false)] string fmt, params object[] args)
            {
                // The message is formatted with the invariant culture first, then stamped with a
                // UTC time.
                var message = string.Format(CultureInfo.InvariantCulture, fmt, args);
                message = string.Format(
                    CultureInfo.CurrentCulture,
                    "{0}: {1}{2}",
                    DateTime.UtcNow.ToString("yyyyMMdd HH:mm:ss", CultureInfo.InvariantCulture),
                    message,
                    Environment.NewLine);
                lock (LogWriteLock)
                {
                    var successfullyLogged = false;
                    // IOException, such as another process holding the file, retries forever after
                    // a random pause of 10 to 250 ms. An access or security failure drops the
                    // message instead.
                    while (!successfullyLogged)
                    {
                        successfullyLogged = true;
                        try
                        {
                            FileHelper.EnsureDirectoryExistsForFile(this.logFileForProcess);
                            File.AppendAllText(this.logFileForProcess, message);
                        }
                        catch (IOException)
                        {
                            successfullyLogged = false;
                            Thread.Sleep(new Random().Next(10, 250));
                        }
                        catch (UnauthorizedAccessException)
                        {
                            return;
                        }
                        catch (System.Security.SecurityException)
                        {
                            return;
                        }
                    }
                }
            }
        }

        private static ClientLicenseManager instance;
        private const string NormalLicenseExt = "elf";

        private readonly SoftSecureConstants constants;
        private readonly string localLicenseLocation;
        private readonly string globalLicenseLocation;
        private readonly List<string> activeLicenseLocations = new List<string>();
        private bool licensesLoaded;

        private ApplicationTrialer trialer;

        private readonly HashSet<string> ownedLicensedAppCodes = new HashSet<string>();
        private readonly HashSet<string> validLegacyTrialCodes = new HashSet<string>();

        private readonly RSACryptoServiceProvider publicKey;

        private readonly List<KeyValuePair<License, string>> licensesAndFiles =
            new List<KeyValuePair<License, string>>();

        #region Constructors

        private ClientLicenseManager(SoftSecureConstants constants)
        {
            this.constants = constants;
            this.localLicenseLocation = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                                        + @"\GarbeNix\licences";
            this.globalLicenseLocation = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                                         + @"\GarbeNix\licences";
            // These are all the folders scanned on load: common data, roaming user data, local
            // user data, and the assembly's own folder.
            this.activeLicenseLocations.Add(this.localLicenseLocation);
            this.activeLicenseLocations.Add(this.globalLicenseLocation);
            this.activeLicenseLocations.Add(
                Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
                + @"\GarbeNix\licences");
            this.activeLicenseLocations.Add(
                Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\licences");

            this.publicKey = new RSACryptoServiceProvider();
            // Only the public half is loaded, so this key can verify signatures but cannot create
            // them.
            this.publicKey.FromXmlString(constants.LicensePublicKeyXml);
        }

        #endregion Constructors

        #region Properties

        public static event EventHandler<EventArgs> LicensesUpdated;

        public static ClientLicenseManager Instance
        {
            get
            {
                if (instance == null)
                {
                    throw new InvalidOperationException(Resources.InstanceNotCreatedYet);
                }

                return instance;
            }
        }

        public static bool IsInitialized
        {
            get { return instance != null; }
        }

        #endregion

        #region Static Methods

        #region Initializers

        /// <summary>
        /// With the default value for "disableLicenseUpdates", creates <c>ClientLicenseManager</c> and all of the
        /// associated background resources necessary for a license check.
        /// </summary>
        public static void CreateInstance(SoftSecureConstants constants)
        {
            debugLog = new ClientLicenseManagerDebugLog();
            debugLog.LogText("[CALL-IN] CreateInstance(" + constants + ')');
            CreateInstance(constants, false);
        }

        static readonly object CreateInstanceLock = new Object();

        /// <summary>
        /// Allows for disabled online/server license updates for use in a disconnected development environment.
        /// </summary>
        [SuppressMessage(
            "Microsoft.Naming", 
            "CA2204:Literals should be spelled correctly", 
            MessageId = "CreateInstance",
            Justification = "Is correct.")]
        public static void CreateInstance(SoftSecureConstants constants, bool disableLicenseUpdates)
        {
            lock (CreateInstanceLock)
            {
                if (constants == null)
                {
                    throw new ArgumentNullException("constants");
                }

                // A later call returns here even when it passes different constants, because the
                // first instance wins. Only a failed construction leaves instance null for a
                // retry.
                if (instance != null)
                {
                    return;
                }

                try
                {
                    // CreateInstance does not load licenses itself. Loading happens on first use
                    // through LoadLicenses, or in EnsureInstanceExists.
                    instance = new ClientLicenseManager(constants);
                }
                catch (System.Management.ManagementException ex)
                {
                    throw new InvalidOperationException(
                        string.Format(
                            CultureInfo.CurrentCulture,
                            Resources.ClientLicenseManager_FatalErrorWMI,
                            ex.GetType(),
                            ex.Message),
                        ex);
                }
                catch (Exception ex)
                {
                    throw new InvalidOperationException(
                        string.Format(
                            CultureInfo.CurrentCulture, Resources.ClientLicenseManager_FatalError, ex.GetType(), ex.Message),
                        ex);
                }

                if (!disableLicenseUpdates)
                {
                    // Both the disableLicenseUpdates parameter and the EnableAutoLicenseUpdates
                    // setting must allow it before the background sync starts.
                    if (Settings.EnableAutoLicenseUpdates)
                    {
                        // The thread is created with default settings, which makes it a foreground
                        // thread. A running update can therefore keep the process alive until it
                        // finishes.
                        new Thread(() => instance.StartupThread()).Start();
                        Settings.NotifyEnableAutoLicenseUpdatesUsed();
                    }
                }
            }
        }

        /// <summary>
        /// On the client startup thread, will fetch the latest licenses from the license server.
        /// </summary>
        [SuppressMessage(
            "Microsoft.Design", 
            "CA1031:DoNotCatchGeneralExceptionTypes", 
            Justification = "No exceptions want to be bubbled up here.")]
        private void StartupThread()
        {
            // The sync waits 10 seconds before contacting the license service. Any exception is
            // swallowed so a failing service cannot end the process through this thread.
            Thread.Sleep(10000);

            try
            {
                this.UpdateAllLicenses();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Loads all licenses saved on disk without calling into the license service to update those licenses.
        /// The loading happens under the singleton lock.
        /// </summary>
        private void LoadLicenses()
        {
            debugLog.LogText("[CALL-IN] LoadLicenses()");
            lock (CreateInstanceLock)
            {
                // A load runs once until a caller clears licensesLoaded under the same lock.
                // RefreshLicense, UpdateAllLicenses and Deactivate all clear the flag first and
                // then call this method.
                if (this.licensesLoaded)
                {
                    debugLog.LogText(" [RETURN] Happened already.");
                    // An early return here does not raise LicensesUpdated. The event fires only
                    // after an actual load.
                    return;
                }

                // Both collections are rebuilt from scratch on each load, so a deleted file
                // disappears from them. validLegacyTrialCodes is not cleared and keeps trial codes
                // across reloads.
                this.licensesAndFiles.Clear();
                this.ownedLicensedAppCodes.Clear();
                debugLog.LogText(string.Join(";", this.activeLicenseLocations.ToArray()));
                var fingerprint = EnvironmentInterrogator.Instance.Fingerprint;
                debugLog.LogText(" [FINGERPRINT] " + fingerprint);
                var legacyFingerprint = EnvironmentInterrogator.Instance.LegacyFingerprint;
                debugLog.LogText(" [LEGACY FINGERPRINT] " + legacyFingerprint);

                // Only top-level *.elf files in folders that exist are read, in the order of
                // activeLicenseLocations. A license present in two folders is loaded twice.
                foreach (var location in this.activeLicenseLocations.Where(Directory.Exists).SelectMany(
                    cur => Directory.GetFiles(cur, "*." + NormalLicenseExt, SearchOption.TopDirectoryOnly)))
                {
                    // An exception while reading or processing one file ends the whole load.
                    // licensesLoaded then stays false, so the next caller tries again.
                    this.ProcessLicense(location, fingerprint, legacyFingerprint);
                }

                this.licensesLoaded = true;
            }

            // The event is raised after the lock is released, so handlers run outside
            // CreateInstanceLock.
            LicensesUpdated.Raise(this);
        }

        /// <summary>
        /// Processes a license in the given license location.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "It's not")]
        private void ProcessLicense(string licenseLocation, EnvironmentKey fp, EnvironmentKey legacyfp)
        {
            debugLog.LogText("[CALL-IN] ProcessLicense(licenseLocation=" + licenseLocation + ", fp=" + fp + ", legacyfp="
                            + legacyfp + ")");
            string signedLicenseBlockXml;
            using (Stream signedLicenseBlockStream = new FileStream(
                licenseLocation, FileMode.Open, FileAccess.Read, FileShare.Read))
            using (var sr = new StreamReader(signedLicenseBlockStream))
            {
                signedLicenseBlockXml = sr.ReadToEnd();
            }

            var signedLicense = LicenseBlock.Extract(
                new LicenseBlock(signedLicenseBlockXml),
                this.constants.GetLicenseBlockPasswordBytes(),
                this.constants.GetLicenseBlockSaltBytes());
            if (signedLicense == null)
            {
                debugLog.LogText(" [QUIT 1] Extraction failed, license ignored.");
                return;
            }

            // Only a block that both decrypts and carries a signature matching the built-in public
            // key gets as far as the environment check.
            if (!signedLicense.VerifySign(this.publicKey))
            {
                debugLog.LogText(" [QUIT 2] Sign verification failed, license ignored.");
                return;
            }

            debugLog.LogText(" Sign verification succeeded.");
            var envLic = signedLicense.EnvironmentLicense;
            // A license is accepted if it matches either the current or the legacy fingerprint.
            // This lets licenses issued before the fingerprint change keep working.
            if (!envLic.ValidInEnvironment(fp) && !envLic.ValidInEnvironment(legacyfp))
            {
                debugLog.LogText(" [QUIT 3] Environment validation failed, license ignored.");
                return;
            }

            var lic = envLic.License;
            debugLog.LogText(" Environment key accepted, license is good.");
            //// License is valid in environment and signature is intact.  Process the license information.
            {
                // A license is kept for update and deactivation even when it names no application.
                // The checks below only decide whether codes are added to ownedLicensedAppCodes.
                this.licensesAndFiles.Add(new KeyValuePair<License, string>(lic, licenseLocation));
                if (lic.OwnedBundle == null)
                {
                    debugLog.LogText(" [QUIT 4] OwnedBundle was null, no specific application is licensed.");
                    return;
                }

                if (lic.OwnedBundle.Bundle == null)
                {
                    debugLog.LogText(" [QUIT 5] OwnedBundle.Bundle was null, no specific application is licensed.");
                    return;
                }

                if (lic.OwnedBundle.Bundle.AppLicenses == null)
                {
                    debugLog.LogText(" [QUIT 6] OwnedBundle.Bundle.AppLicenses was null, no specific application is licensed.");
                    return;
                }

                foreach (var appl in lic.OwnedBundle.Bundle.AppLicenses)
                {
                    // The set ignores duplicate codes, so the same application licensed by several
                    // files is counted once.
                    var added = this.ownedLicensedAppCodes.Add(appl.Code);
                    debugLog.LogText(" [RECORD] " + appl.Code + ": Success on adding to application codes set.");
                }
            }

            debugLog.LogText(" [NORMAL RETURN] No more work to do.");
        }

        #endregion Initializers

        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields", Justification = "Justified (great TV show)")]
        private static ClientLicenseManagerDebugLog debugLog;

        #region Public APIs

        /// <summary>
        /// Before using any other Client License Manager functionality, this method must be called inside a process to
        /// spin up the shared singleton record for the Client License Manager and its trialer.  All other use of this
        /// class is singleton style.
        /// </summary>
        private static void EnsureInstanceExists()
        {
            if (!IsInitialized)
            {
                // This static path creates the instance with the default constants when no caller
                // has done so, and loads licenses at once so the checks below see data.
                CreateInstance(new GarbeNixSoftSecureConstants());
                Instance.LoadLicenses();
            }

            // The trialer is created lazily here and in the four-argument GetLicense, so both
            // paths tolerate an instance made without it.
            if (Instance.trialer == null)
            {
                Instance.trialer = new ApplicationTrialer();
            }
        }

        /// <summary>
        /// Throws a license exception if the application is not licensed.
        /// </summary>
        public static void ThrowIfNoApplicationCodeLicensed(bool allowTrialMode)
        {
            if (!IsAnyApplicationCodeLicensed(allowTrialMode))
            {
                throw new LicenseException();
            }
        }

        /// <summary>
        /// Throws a license exception if no application code is licensed, for the schema compare
        /// engine that every product shares; trials count unless allowTrialMode is false.
        /// </summary>
        public static void ThrowIfNoApplicationCodeLicensed(bool schemaCompare, bool allowTrialMode = true)
        {
            ThrowIfNoApplicationCodeLicensed(allowTrialMode);
        }

        /// <summary>
        /// Throws a license exception if none of the application codes are licensed.
        /// </summary>
        public static void ThrowIfNoApplicationCodeLicensed(bool allowTrialMode, params string[] applicationCodes)
        {
            if (!IsAnyApplicationCodeLicensed(allowTrialMode, applicationCodes))
            {
                throw new LicenseException();
            }
        }

        /// <summary>
        /// Returns whether any application code is licensed, optionally counting trials.  This static method does not
        /// require an instantiated object of type <c>ClientLicenseManager</c>.
        /// </summary>
        public static bool IsAnyApplicationCodeLicensed(bool allowTrialMode)
        {
            EnsureInstanceExists();
            // With allowTrialMode true, any trial code recorded by GetLicense or any active trial
            // counts as licensed.
            var success = Instance.ownedLicensedAppCodes.Count > 0;
            var allowTrialCode = allowTrialMode && (Instance.validLegacyTrialCodes.Count > 0);
            return success || allowTrialCode || (allowTrialMode && Instance.trialer.AnyActiveTrials);
        }

        /// <summary>
        /// Returns whether any of the given application codes is licensed, optionally counting trials.  This static
        /// method does not require an instantiated object of type <c>ClientLicenseManager</c>.
        /// </summary>
        public static bool IsAnyApplicationCodeLicensed(bool allowTrialMode, params string[] applicationCodes)
        {
            debugLog.LogText(
                "[CALL-IN] IsAnyApplicationCodeLicensed(allowTrialMode=" + allowTrialMode + ", applicationCodes="
                + string.Join(",", applicationCodes) + ")");
            EnsureInstanceExists();
            var allLicensedCodes = new List<string>(Instance.ownedLicensedAppCodes);
            if (allowTrialMode)
            {
                Instance.validLegacyTrialCodes.Each(allLicensedCodes.Add);
            }

            // Codes are compared ignoring case here. GetLicense and Deactivate compare with exact
            // case.
            if (applicationCodes.Any(
                cur => allLicensedCodes.Any(
                    cur2 => string.Equals(cur2, cur, StringComparison.OrdinalIgnoreCase))))
            {
                debugLog.LogText(" [QUIT 1] Current license found.");
                return true;
            }

            if (allowTrialMode)
            {
                // When no owned or recorded trial code matches, the trialer decides; its answer is
                // returned directly.
                return Instance.trialer.AnyActiveTrialsFor(applicationCodes);
            }

            debugLog.LogText(" [QUIT 2] All negatives.");
            return false;
        }

        #endregion Public APIs

        #endregion Static Methods

        public SoftSecureConstants Constants { get { return this.constants; } }

        /// <summary>
        /// Forces the loading of licenses to go through again.  This method does nothing to update the licenses (if any
        /// should be updated), just re-loads the license folder(s).  While a refresh is going through, the singleton lock for
        /// the current ClientLicenseManager is held until the refresh is complete.
        /// </summary>
        public void RefreshLicense()
        {
            lock (CreateInstanceLock)
            {
                // Only the flag is cleared under the lock. LoadLicenses takes the lock again to do
                // the work.
                this.licensesLoaded = false;
            }

            this.LoadLicenses();
        }

        /// <summary>
        /// Updates all licenses that have non-current information on the license server.  This method does result in a
        /// license reload when any license changed.
        /// </summary>
        public void UpdateAllLicenses()
        {
            if (!this.licensesLoaded)
            {
                this.LoadLicenses();
            }

            var anyFail = false;
            using (var client = new AppServicesProxy())
            {
                client.Url = this.Constants.AppServicesUrl.OriginalString;
                var newFingerprint = EnvironmentInterrogator.Instance.Fingerprint;
                var legacyFingerprint = EnvironmentInterrogator.Instance.LegacyFingerprint;
                List<KeyValuePair<License, string>> localLicensesAndFiles;
                lock (CreateInstanceLock)
                {
                    // The list is copied under the lock so the network calls below run without
                    // holding it. A reload from another thread clears and refills
                    // licensesAndFiles, which would otherwise break this enumeration.
                    localLicensesAndFiles = new List<KeyValuePair<License, string>>(this.licensesAndFiles);
                }

                foreach (var licenseAndFilePair in localLicensesAndFiles)
                {
                    var bundle = licenseAndFilePair.Key.OwnedBundle;
                    var result = client.UpdateLicense(
                        new UpdateRequest(
                            bundle.ActivationKey, 
                            newFingerprint, 
                            bundle.MaintenanceExpiry,
                            bundle.Expiry,
                            bundle.GetFeaturesHash()));

                    // Give precedence to the current fingerprint.  Some licenses might still be registered on the
                    // server with the legacy fingerprint, so if the license isn't found with the current fingerprint,
                    // try again with the legacy one.
                    switch (result.Result)
                    {
                        // Here anyFail means "something changed on disk". It forces the reload at
                        // the end so the in-memory sets match the rewritten file.
                        case UpdateResult.UpdateRequired:
                            anyFail = true;
                            // CommitNewLicenseBlock verifies the returned block and calls
                            // RefreshLicense, so this loop can reload several times. The local
                            // snapshot keeps the iteration unaffected.
                            this.CommitNewLicenseBlock(result.License, licenseAndFilePair.Value);
                            break;
                        // LicenseDeleted for the current fingerprint is not final. The same
                        // activation key is asked again with the legacy fingerprint, and only a
                        // second LicenseDeleted removes the file.
                        case UpdateResult.LicenseDeleted:
                            result = client.UpdateLicense(
                                new UpdateRequest(
                                    bundle.ActivationKey,
                                    legacyFingerprint,
                                    bundle.MaintenanceExpiry,
                                    bundle.Expiry,
                                    bundle.GetFeaturesHash()));
                            switch (result.Result)
                            {
                                case UpdateResult.UpdateRequired:
                                    anyFail = true;
                                    this.CommitNewLicenseBlock(result.License, licenseAndFilePair.Value);
                                    break;
                                // This is reached only when the server reports the license deleted
                                // under both fingerprints. The local file is then removed so the
                                // next load drops it.
                                case UpdateResult.LicenseDeleted:
                                    anyFail = true;
                                    if (File.Exists(licenseAndFilePair.Value))
                                    {
                                        File.Delete(licenseAndFilePair.Value);
                                    }

                                    break;
                            }

                            break;
                    }
                }
            }

            // The reload is skipped when every license was current, which keeps the loaded sets
            // and avoids raising LicensesUpdated for nothing.
            if (anyFail)
            {
                lock (CreateInstanceLock)
                {
                    this.licensesLoaded = false;
                }

                this.LoadLicenses();
            }
        }

        /// <summary>
        /// Retrieves the license detail block for the application code that is valid for the given version
        /// today: one allowing a higher version, or with maintenance running to now or later.
        /// </summary>
        public LicenseDetails GetLicense(string appCode, FileVersion version)
        {
            return this.GetLicense(appCode, version, DateTime.Now);
        }

        /// <summary>
        /// Retrieves a license detail block from the currently loaded licenses which has not expired, has an
        /// application code matching the one passed, and either a maximum version higher than the one passed or a
        /// maintenance expiration on or after the given date.  If more than one of the currently loaded licenses match
        /// these criteria, the one which was issued most recently is returned.
        /// </summary>
        public LicenseDetails GetLicense(string appCode, FileVersion version, DateTime maintenanceDate)
        {
            if (!this.licensesLoaded)
            {
                this.LoadLicenses();
            }

            var matchingLicenses = new List<LicenseDetails>();

            List<License> licenses;
            lock (CreateInstanceLock)
            {
                licenses =
                    new List<License>(from queue in this.licensesAndFiles select queue.Key);
            }

            foreach (var license in licenses)
            {
                // Expiry is compared with local time, so a bundle expiring today is skipped once
                // that moment has passed. A null expiry never expires.
                if (license.OwnedBundle.Expiry.HasValue && license.OwnedBundle.Expiry.Value < DateTime.Now)
                {
                    continue;
                }

                foreach (var appLicense in license.OwnedBundle.Bundle.AppLicenses)
                {
                    // The exact, case-sensitive match means "abc" does not find a license for
                    // "ABC".
                    if (appLicense.Code != appCode)
                    {
                        continue;
                    }

                    // A license qualifies if it allows a newer version than requested or its
                    // maintenance runs to or past the date. For example, MaxVersion 5 with version
                    // 4 qualifies even after maintenance ended.
                    var higherVersion = appLicense.MaxVersion != null && appLicense.MaxVersion > version;
                    var licenseInMaintenance = license.OwnedBundle.MaintenanceExpiry >= maintenanceDate;
                    if (higherVersion || licenseInMaintenance)
                    {
                        matchingLicenses.Add(
                            new LicenseDetails(
                                license.Issued,
                                license.Organization,
                                appLicense,
                                license.OwnedBundle.ActivationKey.ToString(),
                                false,
                                license.OwnedBundle.Expiry,
                                license.OwnedBundle.MaintenanceExpiry));
                    }
                }
            }

            if (matchingLicenses.Count == 0)
            {
                return null;
            }

            // The comparer orders by Issued descending, so index 0 is the most recently issued
            // match.
            matchingLicenses.Sort(this);
            return matchingLicenses[0];
        }

        public bool Deactivate(string appCode)
        {
            if (!this.licensesLoaded)
            {
                this.LoadLicenses();
            }

            List<KeyValuePair<License, string>> licensesToDeactivate;
            lock (CreateInstanceLock)
            {
                // The choice is made under the lock from the current list. The server call below
                // works on this copy.
                licensesToDeactivate = (from queue in this.licensesAndFiles
                                       where
                                           queue.Key.OwnedBundle.Bundle.AppLicenses.Any(
                                           cur => cur.Code == appCode)
                                       select queue).ToList();
            }

            return this.Deactivate(licensesToDeactivate);
        }

        /// <summary>
        /// Given a specific activation key, invokes the server method to deactivate it and then removes the file from
        /// the license directory.  If the server does not confirm the deactivation or the files cannot be removed,
        /// false is returned.
        /// </summary>
        /// <param name="activationKey">The key for the activation record.</param>
        /// <returns>Whether any activations were successfully deactivated.</returns>
        public bool Deactivate(HashedKey activationKey)
        {
            if (!this.licensesLoaded)
            {
                this.LoadLicenses();
            }

            List<KeyValuePair<License, string>> licensesToDeactivate;
            lock (CreateInstanceLock)
            {
                licensesToDeactivate = (from queue in this.licensesAndFiles
                                         where queue.Key.OwnedBundle.ActivationKey == activationKey
                                         select queue).ToList();
            }

            return this.Deactivate(licensesToDeactivate);
        }

        /// <summary>
        /// Actually performs the deactivation work necessary by informing the license server that the licenses have
        /// been removed and removing the licenses from the machine.  The licenses are reloaded afterwards.
        /// </summary>
        /// <param name="licensesToDeactivate">
        /// The licenses to deactivate.
        /// </param>
        private bool Deactivate(List<KeyValuePair<License, string>> licensesToDeactivate)
        {
            using (var client = new AppServicesProxy())
            {
                client.Url = Instance.Constants.AppServicesUrl.OriginalString;
                // Local files are deleted only after the server confirms the deactivation.
                // Otherwise the files are kept and the licenses are reloaded unchanged.
                if (client.DeactivateLicenses(from license in licensesToDeactivate select license.Key))
                {
                    try
                    {
                        // Delete the files off the local box to reflect the server's copy being removed.
                        (from queue in licensesToDeactivate select queue.Value).Each(File.Delete);
                    }
                    catch (IOException)
                    {
                        // A failed delete is retried once after 500 ms. A second IOException gives
                        // up and returns false, and any files already deleted stay deleted.
                        Thread.Sleep(500);
                        try
                        {
                            // Try it again.  There were race conditions in which we were unable to access
                            // the file
                            // so we delay and try again.
                            (from queue in licensesToDeactivate select queue.Value).Each(File.Delete);
                        }
                        catch (IOException)
                        {
                            // Every exit path reloads, so the in-memory sets always reflect what
                            // is left on disk, whatever the outcome.
                            lock (CreateInstanceLock)
                            {
                                this.licensesLoaded = false;
                            }

                            this.LoadLicenses();
                            return false;
                        }
                    }

                    lock (CreateInstanceLock)
                    {
                        this.licensesLoaded = false;
                    }

                    this.LoadLicenses();
                    return true;
                }
            }

            lock (CreateInstanceLock)
            {
                this.licensesLoaded = false;
            }

            this.LoadLicenses();
            return false;
        }

        /// <summary>
        /// Retrieves the best matching loaded license and, if there is none and a trial duration is given, falls back
        /// to a trial for the application code.
        /// </summary>
        /// <returns>
        ///   Null if no license was found.
        /// </returns>
        public LicenseDetails GetLicense(string appCode, FileVersion version, DateTime releaseDate, TimeSpan? trialDuration)
        {
            var localLicenseDetails = this.GetLicense(appCode, version, releaseDate);
            if (localLicenseDetails != null)
            {
                return localLicenseDetails;
            }

            if (this.trialer == null)
            {
                this.trialer = new ApplicationTrialer();
            }

            // Without a trial duration, no trial is attempted and null is returned when no license
            // matched.
            if (trialDuration.HasValue)
            {
                localLicenseDetails = this.trialer.GetTrial(appCode, version, trialDuration.Value);
                if (localLicenseDetails != null)
                {
                    // Recording the trial code makes IsAnyApplicationCodeLicensed count it
                    // whenever trial mode is allowed, for the life of the process.
                    var added = this.validLegacyTrialCodes.Add(localLicenseDetails.AppLicense.Code);
                }
            }

            return localLicenseDetails;
        }

        /// <summary>
        /// Returns the set <c>LicenseDetails</c> set representing the entire user's environment through the scope of
        /// how the ClientLicenseManager defined an environment for valid licensing.  In general, licenses representing
        /// revisions of the same application code can be licenses multiple times and this method will return the
        /// latest of those revisions (by maximum version or issue date).
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Not appropriate.")]
        public ReadOnlyCollection<LicenseDetails> GetAllLicenses()
        {
            if (!this.licensesLoaded)
            {
                this.LoadLicenses();
            }

            var chosenLicenses = new Dictionary<string, LicenseDetails>();

            List<License> licenses;
            lock (CreateInstanceLock)
            {
                licenses =
                    new List<License>(from queue in this.licensesAndFiles select queue.Key);
            }

            foreach (var license in licenses)
            {
                if (license.OwnedBundle.Expiry.HasValue)
                {
                    if (license.OwnedBundle.Expiry.Value < DateTime.Now)
                    {
                        continue;
                    }
                }

                foreach (var appLicense in license.OwnedBundle.Bundle.AppLicenses)
                {
                    var replaceData = false;
                    LicenseDetails foundSoFar;
                    // The first license seen for a code is always kept, and later ones can only
                    // replace it. Expired bundles never take part.
                    if (!chosenLicenses.TryGetValue(appLicense.Code, out foundSoFar))
                    {
                        replaceData = true;
                    }
                    else
                    {
                        // A null MaxVersion is taken as unbounded and always replaces the earlier
                        // choice. A later issue date also replaces it, even with a lower
                        // MaxVersion, so the last qualifying file in load order can win.
                        if (appLicense.MaxVersion == null || appLicense.MaxVersion > foundSoFar.AppLicense.MaxVersion)
                        {
                            replaceData = true;
                        }

                        if (license.Issued > foundSoFar.Issued)
                        {
                            replaceData = true;
                        }
                    }

                    if (replaceData)
                    {
                        chosenLicenses[appLicense.Code] = new LicenseDetails(
                            license.Issued,
                            license.Organization,
                            appLicense,
                            license.OwnedBundle.ActivationKey.ToString(),
                            false,
                            license.OwnedBundle.Expiry, license.OwnedBundle.MaintenanceExpiry);
                    }
                }
            }

            return new ReadOnlyCollection<LicenseDetails>(new List<LicenseDetails>(chosenLicenses.Values));
        }

        public bool LicenseBlockIsValid(LicenseBlock block)
        {
            // This only checks that the block decrypts. The signature and environment are not
            // verified.
            return LicenseBlock.Extract(
                block,
                this.constants.GetLicenseBlockPasswordBytes(),
                this.constants.GetLicenseBlockSaltBytes()) != null;
        }

        /// <summary>
        /// Writes a license block to disk in a valid location and for a valid application in the preferred directory
        /// for that license based on it's bundle ID in the current environment. 
        /// </summary>
        /// <param name="block">
        /// The block of XML representing a license to this software for the customer.  The customer is generally
        /// prompted to submit the textual value of this variable on disk as a file into a location that scans for,
        /// loads, and uses this information when reporting on licensing data.
        /// </param>
        public void CommitNewLicenseBlock(LicenseBlock block)
        {
            this.CommitNewLicenseBlock(block, null);
        }

        /// <summary>
        /// Writes a license block to disk in a valid location and for a valid application in the preferred directory
        /// for that license based on it's bundle ID in the current environment.
        /// </summary>
        /// <remarks>
        /// Every failure is reported as a <c>LicenseException</c>.
        /// </remarks>
        /// <param name="block">
        /// The block of XML representing a license to this software for the customer.  The customer is generally
        /// prompted to submit the textual value of this variable on disk as a file into a location that scans for,
        /// loads, and uses this information when reporting on licensing data.
        /// </param>
        /// <param name="existingFilePath">
        /// The file that the user is changing to be the most recent license file.  If an existing license update
        /// should go to the same file, provide that file path here.
        /// </param>
        public void CommitNewLicenseBlock(LicenseBlock block, string existingFilePath)
        {
            if (block == null)
            {
                throw new ArgumentNullException("block");
            }

            try
            {
                // SECURITY CRITICAL: NEVER!!! LOAD ANY FILE INTO MEMORY THAT HAS NOT BEEN CHECKED AGAINST A
                // HARD-CODED PUBLIC ENCRYPTION STANDARD!
                var signedLicense = LicenseBlock.Extract(
                    block,
                    this.constants.GetLicenseBlockPasswordBytes(),
                    this.constants.GetLicenseBlockSaltBytes());
                if (signedLicense == null)
                {
                    throw new LicenseException(Resources.ClientLicenseManager_Invalid_license_block);
                }

                if (!signedLicense.VerifySign(this.publicKey))
                {
                    throw new LicenseException(Resources.ClientLicenseManager_Invalid_sign);
                }

                // The current fingerprint is tried first and the legacy one second, the same rule
                // as when loading.
                if (!signedLicense.EnvironmentLicense.ValidInEnvironment(EnvironmentInterrogator.Instance.Fingerprint))
                {
                    if (!signedLicense.EnvironmentLicense.ValidInEnvironment(
                        EnvironmentInterrogator.Instance.LegacyFingerprint))
                    {
                        throw new LicenseException(Resources.ClientLicenseManager_Invalid_environment);
                    }
                }

                // The mask 10 keeps only the bits with values 2 and 8 of the enforced fields. If
                // either is set, the file goes to the ApplicationData folder held in
                // globalLicenseLocation; otherwise it goes to the CommonApplicationData folder
                // held in localLicenseLocation. Both folders are searched on load, so either
                // target is found again.
                var licenseTargetDir =
                    (((int)signedLicense.EnvironmentLicense.EnforcedEnvironmentFields) & 10) > 0
                        ? this.globalLicenseLocation
                        : this.localLicenseLocation;

                // New files are named after the owned bundle id. Committing another block for the
                // same bundle without an existing path overwrites the earlier file in that folder.
                var fileName = signedLicense.EnvironmentLicense.License.OwnedBundle.Id + ".elf";

                // An update passes the file it came from, so the new block overwrites that file.
                // Without this, the reload would also see the old file and carry both licenses.
                var licenseFullPath = existingFilePath ?? licenseTargetDir + "\\" + fileName;
                var targetDir = Path.GetDirectoryName(licenseFullPath);
                if (targetDir != null)
                {
                    try
                    {
                        if (!Directory.Exists(targetDir))
                        {
                            Directory.CreateDirectory(targetDir);
                        }
                    }
                    catch (IOException)
                    {
                        throw new LicenseException(string.Format(
                            CultureInfo.CurrentCulture, 
                            Resources.ClientLicenseManager_Unable_to_create_license_directory___0_,
                            targetDir));
                    }
                }

                try
                {
                    // Any existing file at this path is overwritten without a backup.
                    File.WriteAllText(licenseFullPath, block.ToString());
                }
                catch (IOException)
                {
                    throw new LicenseException(string.Format(
                        CultureInfo.CurrentCulture, 
                        Resources.ClientLicenseManager_Unable_to_write_license_to_file___0_,
                        licenseFullPath));
                }

                // A refresh reloads all folders so the new license takes effect at once.
                this.RefreshLicense();
            }
            catch (LicenseException)
            {
                // A LicenseException already carries a specific message and is passed on
                // unchanged. Any other failure is replaced with a generic invalid-license message.
                throw;
            }
            catch (Exception)
            {
                throw new LicenseException(Resources.ClientLicenseManager_The_specified_license_is_invalid_);
            }
        }

        int IComparer<LicenseDetails>.Compare(LicenseDetails x, LicenseDetails y)
        {
            // The list sorted here never holds nulls, so these checks only guard direct callers of
            // the interface.
            if (x == null)
            {
                throw new ArgumentNullException("x");
            }

            if (y == null)
            {
                throw new ArgumentNullException("y");
            }

            // Negating the comparison reverses the order. An item issued in March sorts before one
            // issued in January.
            return -1 * x.Issued.CompareTo(y.Issued);
        }

        #region IDisposable Members

        /// <summary>
        /// Finalizer.
        /// </summary>
        ~ClientLicenseManager()
        {
            this.Dispose(false);
        }

        /// <summary>
        /// Callable public implementation of IDisposable.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            // Suppressing finalization is safe here because Dispose has already released the key.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Dispose design pattern implementation.
        /// </summary>
        private void Dispose(bool disposing)
        {
            // The finalizer path leaves the key alone, because another managed object may already
            // be finalized by then.
            if (disposing)
            {
                ((IDisposable)this.publicKey).Dispose();
            }
        }

        #endregion internal IDisposable
    }
}
