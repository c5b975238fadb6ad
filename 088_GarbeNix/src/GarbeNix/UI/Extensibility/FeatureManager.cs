namespace GarbeNix.UI.Extensibility {
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using ActivityLogs;
    using Common.Helper;
    using Common.Options;
    using Common.Serialization;
    using Interfaces;

    /// <summary>
    /// Manages all the plugins for the application.
    /// </summary>
    public static class FeatureManager {
        #region Private Static Fields

        /// <summary>
        /// Resolved once when the type is first used; every feature's storage path is built under
        /// this per-user application-data folder.
        /// </summary>
        private static readonly string _personalFilesLocation = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
        static HotkeyStore _hotkeyManager;
        static FeatureLoader _manager;
        static RecentFileList _recentFiles;
        private static readonly object _syncLock = new object();

        #endregion Private Static Fields

        #region Public Static Properties

        /// <summary>
        /// Gets all the Features that are currently available.
        /// </summary>
        /// <value>
        /// All the features.
        /// </value>
        public static IEnumerable<IFeature> Features {
            get {
                // Before Initialize this yields an empty sequence rather than throwing, unlike the
                // other members here that require initialization.
                if(_manager == null) {
                    return Enumerable.Empty<IFeature>();
                }
                return _manager.Features;
            }
        }

        /// <summary>
        /// Gets any warnings that are generated when the hotkeys are loaded through the <see cref="IHotkeyResolver"/> that was
        /// returned by <see cref="CreateHotkeyResolver"/>.
        /// </summary>
        public static IEnumerable<LoadWarning> HotkeyLoadWarnings {
            get {
                if(_hotkeyManager == null) {
                    throw new InvalidOperationException("Initialize must be called before attempting to retrieve hotkey load warnings.");
                }
                return _hotkeyManager.LoadWarnings;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the FeatureManager is initialized.
        /// </summary>
        /// <value>
        /// <c>true</c> if initialized; otherwise, <c>false</c>.
        /// </value>
        public static bool IsInitialized { get { return _manager != null; } }

        /// <summary>
        /// Gets the license info providers.
        /// </summary>
        /// <value>
        /// The license info providers.
        /// </value>
        public static IEnumerable<ILicenseInfoProvider> LicenseInfoProviders {
            get {
                if(_manager == null) {
                    throw new InvalidOperationException("Initialize must be called before attempting to retrieve licensers.");
                }
                return _manager.LicenseInfoProviders;
            }
        }

        /// <summary>
        /// Gets any warnings that are generated when the options are loaded during initialization.
        /// </summary>
        public static IEnumerable<LoadWarning> OptionLoadWarnings {
            get {
                if(_manager == null) {
                    throw new InvalidOperationException("Initialize must be called before attempting to retrieve option load warnings.");
                }
                // Features without an options object are skipped, so they contribute no warnings
                // instead of causing a null dereference.
                return _manager.Features
                               .Where(feature => feature.Options != null)
                               .SelectMany(feature => feature.Options.LoadWarnings);
            }
        }

        /// <summary>
        /// Gets the list of recently opened files that is tracked in a global manner.
        /// </summary>
        /// <value>
        /// The recent file list.
        /// </value>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "RecentFiles", Justification = "Spelling is correct.")]
        public static RecentFileList RecentFiles {
            get {
                if(_recentFiles == null) {
                    throw new InvalidOperationException("Initialize must be called before accessing the RecentFiles collection.");
                }
                return _recentFiles;
            }
        }

        private static string FeatureManagerPath => CoreStorageProvider.Path;
        private static string HotkeyOptionsFile => FeatureManagerPath + "Hotkeys.xml";

        #endregion Public Static Properties

        /// <summary>
        /// Creates a new instance of an <see cref="IHotkeyResolver"/> to be used for resolving hotkeys.
        /// </summary>
        /// <param name="func">The function to use to for the previous resolver for a chord hotkey resolution.</param>
        public static IHotkeyResolver CreateHotkeyResolver(Func<Guid> func) { return new HotkeyResolver(_hotkeyManager, func); }

        /// <summary>
        /// Finds the by file type.
        /// </summary>
        /// <param name="fileExtension">The file extension.</param>
        /// <returns></returns>
        public static IEnumerable<IFeature> FindByFileType(string fileExtension) {
            if(string.IsNullOrEmpty(fileExtension)) {
                return Enumerable.Empty<IFeature>();
            }

            // Only one leading dot is removed, so ".txt" and "txt" both match a declared extension
            // of "txt"; "..txt" keeps one dot and matches nothing.
            var cleanExtension = fileExtension.StartsWith(".", StringComparison.Ordinal)
                ? fileExtension.Substring(1)
                : fileExtension;

            // Matching is ordinal and ignores case, so "XML" finds a feature declaring "xml".
            return _manager == null
                ? Enumerable.Empty<IFeature>()
                : _manager.Features.Where(feature => feature.SupportedFileTypes.Any(type => type.Extension.Equals(cleanExtension, StringComparison.OrdinalIgnoreCase)));
        }

        /// <summary>
        /// Finds the feature by its unique id.
        /// </summary>
        /// <param name="featureUniqueId">The feature unique id.</param>
        /// <returns>The feature; otherwise, null.</returns>
        public static IFeature FindById(Guid featureUniqueId) { return _manager == null ? null : _manager.FindFeature(featureUniqueId); }

        /// <summary>
        /// Gets the license info provider for the specified assembly.
        /// </summary>
        /// <param name="assembly">The assembly.</param>
        /// <returns></returns>
        public static ILicenseInfoProvider GetLicenseInfoProviderForAssembly(System.Reflection.Assembly assembly) {
            if(_manager == null) {
                throw new InvalidOperationException("Initialize must be called before attempting to retrieve licensers.");
            }
            return _manager.FindLicenseInfoProvider(assembly);
        }

        /// <summary>
        /// Initializes the FeatureManager.
        /// </summary>
        public static void Initialize() {
            // The lock keeps two threads from each building a loader and loading features twice;
            // the null check inside it makes repeated calls do nothing.
            lock (_syncLock) {
                if(_manager != null) {
                    return; // initialization complete
                }

                // _manager is assigned before features finish loading, so IsInitialized can report
                // true while LoadAvailableFeatures is still running or after it has thrown.
                _manager = new FeatureLoader();
                _recentFiles = new RecentFileList();
                _hotkeyManager = new HotkeyStore();

                _manager.LoadAvailableFeatures();
            }
        }

        /// <summary>
        /// Loads the options.
        /// </summary>
        /// <exception cref="System.InvalidOperationException">When <see cref="Initialize"/> has not been called prior.</exception>
        public static void LoadOptions() {
            if(_manager == null || _hotkeyManager == null) {
                throw new InvalidOperationException("Initialize must be called before attempting to load options.");
            }

            // Load the Options like normal
            _manager.Features
                    .Where(feature => feature.Options != null)
                    .Each(LoadOptionsOrCreateDefault);

            // Override the hotkeys with specific settings coming from the "Hotkeys.xml" file within the FeatureManager default path.
            if(File.Exists(HotkeyOptionsFile)) {
                // Hotkey settings from the shared file are loaded after every feature's own
                // options, so the shared file takes precedence.
                _hotkeyManager.Load(HotkeyOptionsFile);
            }
            // Registration runs whether or not the hotkey file exists, so features still get their
            // hotkeys on a first run.
            _hotkeyManager.RegisterFeatures(Features);
        }

        /// <summary>
        /// Saves the options for the FeatureManager and all Features.
        /// </summary>
        /// <exception cref="System.InvalidOperationException">When <see cref="Initialize"/> has not been called prior.</exception>
        public static void SaveOptions() {
            if(_manager == null || _hotkeyManager == null) {
                throw new InvalidOperationException("Initialize must be called before attempting to load options.");
            }

            // FeatureManager Options
            _manager.Features
                    .Where(feature => feature.Options != null)
                    .Each(SaveOptions);

            // Hotkey Options saved to the path of the FeatureManager
            _hotkeyManager.SaveContentTo(HotkeyOptionsFile);
        }

        /// <summary>
        /// Saves the options for the specified feature.
        /// </summary>
        /// <param name="feature">The feature.</param>
        public static void SaveOptions(IFeature feature) {
            // The caller must pass a feature whose Options is not null; the bulk save filters for
            // this, but a direct call does not.
            var path = DetermineFeatureOptionsPath(feature);
            path.EnsureDirectoryExistsForFile();
            feature.Options.SaveContentTo(path);
        }

        /// <summary>
        /// Gets the file path to store this feature's personal information like options, search history, etc.
        /// </summary>
        public static string StoragePath(this IFeature feature) {
            if(feature == null) {
                throw new ArgumentNullException(nameof(feature));
            }
            // The folder combines a sanitized title with the unique id, so two features with the
            // same title still get separate folders. The trailing backslash lets callers append a
            // file name directly.
            return $@"{_personalFilesLocation}\GarbeNix\{feature.Title.GetSafeFileName('_')}.{feature.UniqueId}\";
        }

        private static string DetermineFeatureOptionsPath(IFeature feature) {
            if(feature == null) {
                throw new ArgumentNullException(nameof(feature));
            }
            return StoragePath(feature) + "settings.xml";
        }

        /// <summary>
        /// Loads the options for the <see cref="IFeature"/> or, if those options files does not exist
        /// the default is assigned.
        /// </summary>
        /// <param name="feature">The feature.</param>
        private static void LoadOptionsOrCreateDefault(IFeature feature) {
            var path = DetermineFeatureOptionsPath(feature);
            // The title is passed along with the path, presumably for use in load warnings or the
            // default content; this method does not depend on it.
            feature.Options.LoadOptionsOrCreateDefault(path, feature.Title);
        }
    }
}
