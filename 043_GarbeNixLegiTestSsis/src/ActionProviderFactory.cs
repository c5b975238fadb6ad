using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.IO;
using GarbeNix.Common.Composition;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;

namespace GarbeNix.LegiTest.Ssis
{
    /// <summary>
    /// The manager to contain created Action Providers.
    /// </summary>
    public class ActionProviderFactory : ComposableFactory<ISsisActionProvider>
    {
        /// <summary>
        /// Single shared instance, created under Lock by Initialize; null until the first call.
        /// </summary>
        private static ActionProviderFactory _manager;
        /// <summary>
        /// Keyed by version, so two providers reporting the same version keep only the last one
        /// assigned.
        /// </summary>
        private readonly Dictionary<SqlServerVersion, ISsisActionProvider> _providers = new Dictionary<SqlServerVersion, ISsisActionProvider>();
        
        private ActionProviderFactory()
        {
            var path = typeof(ActionProviderFactory).Assembly.CodeBase;

            if (!String.IsNullOrEmpty(path))
            {
                // CodeBase is a URI; its path is percent-escaped, so it is unescaped before use as
                // a file path.
                var uri = new UriBuilder(path);

                string codeBase = Uri.UnescapeDataString(uri.Path);
                if (!String.IsNullOrEmpty(codeBase))
                {
                    codeBase = Path.GetDirectoryName(codeBase);
                    if (!String.IsNullOrEmpty(codeBase))
                    {
                        CustomSearchPath = codeBase;
                        return;
                    }
                }
            }

            // Fallback when CodeBase gives no directory; if Location is empty too,
            // CustomSearchPath stays unset.
            var location = typeof(ActionProviderFactory).Assembly.Location;
            if (!String.IsNullOrEmpty(location))
            {
                CustomSearchPath = Path.GetDirectoryName(location);
            }
        }
        
        private static readonly object Lock = new object();

        /// <summary>
        /// Initializes the ActionProviderFactory.
        /// The first call creates the factory and loads its parts; later calls do nothing.
        /// </summary>
        public static void Initialize()
        {
            lock (Lock)
            {
                if (_manager != null) return;

                _manager = new ActionProviderFactory();
                _manager.LoadParts();
            }
        }

        /// <summary>
        /// Adds entries to those already composed and reassigns them into the version map.
        /// </summary>
        internal static void ComposeEntries(IEnumerable<ISsisActionProvider> entries)
        {
            Initialize();
            _manager.ComposeFrom(entries);
            _manager.AssignParts();
        }

        private void LoadParts()
        {
            AssignParts();
        }

        private void AssignParts()
        {
            // Assigns with the indexer rather than Add, so a repeated version overwrites instead
            // of throwing.
            Entries.Each(factory => _providers[factory.Version] = factory);
        }

        /// <summary>
        /// Gets the action provider that handles package version defined on <see cref="PackageHolder"/>.
        /// </summary>
        /// <param name="packageHolder">The package holder.</param>
        /// <returns>The ISsisActionProvider for the version of the package, or null if there is none.</returns>
        public static ISsisActionProvider GetActionProvider(PackageHolder packageHolder)
        {
            if (packageHolder == null) throw new ArgumentNullException("packageHolder");

            return GetActionProvider(packageHolder.PackageVersion);
        }

        /// <summary>
        /// Gets the action provider that has the specified SQL version.
        /// </summary>
        /// <param name="version">The version.</param>
        /// <returns>The ISsisActionProvider for the matching version, or null if there is none.</returns>
        public static ISsisActionProvider GetActionProvider(SqlServerVersion version)
        {
            Initialize();
            ISsisActionProvider provider;
            // An unknown version yields null rather than an exception; callers must check.
            return _manager._providers.TryGetValue(version, out provider) ? provider : null;
        }
    }
}
