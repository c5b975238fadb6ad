namespace GarbeNix.UI.Extensibility
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel.Composition;
    using System.ComponentModel.Composition.Hosting;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using log4net;
    using GarbeNix.Common.Helper;
    using GarbeNix.UI.Extensibility.Interfaces;

    /// <summary>
    /// Class used to locate and add features
    /// </summary>
    internal class FeatureFactory
    {
        /// <summary>
        /// The logger
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger("FeatureFactory");

        /// <summary>
        /// List of features
        /// </summary>
#pragma warning disable 649
        [ImportMany]
        private IEnumerable<IFeature> _features;

        /// <summary>
        /// List of license info providers
        /// </summary>
        [ImportMany]
        private IEnumerable<ILicenseInfoProvider> _licenseInfoProviders;
#pragma warning restore 649

        /// <summary>
        /// Gets the list of found features
        /// </summary>
        /// <value>The features.</value>
        public IEnumerable<IFeature> Features
        {
            get
            {
                return this._features ?? Enumerable.Empty<IFeature>();
            }
        }

        /// <summary>
        /// Finds a feature by its Unique ID
        /// </summary>
        /// <param name="featureUniqueId">The feature unique id.</param>
        /// <returns>Feature instance</returns>
        public IFeature FindById(Guid featureUniqueId)
        {
            // Returns null both before loading and when no feature has the given id.
            if (this._features != null)
            {
                return this._features.FirstOrDefault(x => x.UniqueId == featureUniqueId);
            }

            return null;
        }

        /// <summary>
        /// Loads the available features.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Not that complex")]
        public void LoadAvailableFeatures()
        {
            // Throws if the location is empty, for example when the assembly was loaded from bytes
            // and has no file path.
            string assemblyDirectory = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            if (string.IsNullOrEmpty(assemblyDirectory))
            {
                throw new InvalidOperationException("Could not get executing assembly path to load features.");
            }

            // Matches file names ending in "plugin.dll" in the install folder and all of its
            // subfolders. The same list is handed to PluginCatalog to decide whether the cache is
            // still current.
            var dllsInDirectory = new List<string>(Directory.GetFiles(assemblyDirectory, "*plugin.dll", SearchOption.AllDirectories));
            var pc = new PluginCatalog(dllsInDirectory);
            dllsInDirectory.Each(x => Log.InfoFormat(CultureInfo.InvariantCulture, "Found DLL {0} as composition target", x));

            if (pc.IsUpToDate())
            {
                Log.Info("Composition cache is up to date");
                this._features = new List<IFeature>(pc.Features);
                this._licenseInfoProviders = new List<ILicenseInfoProvider>(pc.LicenseInfoProviders);
                LicenseRegistry.SeedLicenseInfoProviders(this._licenseInfoProviders);
                return;
            }

            // The cached catalog is missing or stale, so every plug-in is loaded and composed
            // again. Each assembly gets its own catalog, so one assembly whose types fail to load
            // is skipped instead of failing the whole composition.
            using (var catalog = new AggregateCatalog())
            {
                foreach (string dllPath in dllsInDirectory)
                {
                    // try to load the assembly
                    Assembly assembly = LoadAssembly(dllPath);
                    if (assembly == null)
                    {
                        // could not be loaded. we're not responsible, nothing we can do
                        continue;
                    }

                    AssemblyCatalog assemblyCatalog = null;
                    bool partsFound = false;

                    // Reading Parts is what makes a type load failure surface as
                    // ReflectionTypeLoadException. When that happens, assemblyCatalog may still be
                    // set while partsFound stays false.
                    try
                    {
                        // create the catalog for this single assembly and query for our contracts
                        assemblyCatalog = new AssemblyCatalog(assembly);
                        partsFound = assemblyCatalog.Parts.Any();
                    }
                    catch (ReflectionTypeLoadException ex)
                    {
                        // the catalog could not be created because a type in the assembly failed to load,
                        // so there is nothing we can do besides ignore this assembly and continue
                        Log.Warn(string.Format(CultureInfo.InvariantCulture, "ReflectionTypeLoadException caught while loading DLL {0}, loader exceptions follow", dllPath), ex);
                        ex.LoaderExceptions.Each(x => Log.Error("LoaderException:", x));
                    }

                    // An assembly that throws while its parts are read is neither added nor
                    // disposed.
                    if (partsFound)
                    {
                        Log.InfoFormat(CultureInfo.InvariantCulture, "Found parts in {0}", dllPath);

                        // if the assembly catalog created successfully the first time, we know we can use 
                        // it for the final catalog. otherwise, we will silently ignore it.
                        catalog.Catalogs.Add(assemblyCatalog);
                    }
                    else if (assemblyCatalog != null)
                    {
                        Log.InfoFormat(CultureInfo.InvariantCulture, "No parts found in {0}", dllPath);

                        // the assembly loaded, but did not contain any of the parts our feature factory is looking for.
                        assemblyCatalog.Dispose();
                    }
                }

                // ComposeParts fills both [ImportMany] fields on this instance. If no assembly
                // added a catalog, the fields hold empty sequences rather than null.
                using (var c = new CompositionContainer(catalog))
                {
                    // perform part 'wireups' for imports
                    c.ComposeParts(this);
                }

                // Persist stores the composed features before the licence filter below is applied.
                try
                {
                    // now that we have composed the catalog. store the found composed features
                    new PluginCatalog(this._features, this._licenseInfoProviders, dllsInDirectory).Persist();
                }
                catch (IOException)
                {
                    // IO errors are ignored; the stored catalog is only an optimization and the app works without it
                }
                
                // grab a list of what assemblies provide license info so that features without an associated license can be filtered out
                var licensedAssemblies = new HashSet<string>();

                // add the assemblies that provide license info providers
                foreach (ILicenseInfoProvider licenseInfoProvider in this._licenseInfoProviders)
                {
                    // Assemblies are matched by full name, which includes the version. A feature
                    // whose assembly differs only in version from a provider's assembly does not
                    // count as licensed.
                    licensedAssemblies.AddIfNotExists(licenseInfoProvider.GetType().Assembly.FullName);
                }

                // Registers the same providers that the cached path passes on, so both paths seed
                // the registry before returning.
                LicenseRegistry.SeedLicenseInfoProviders(this._licenseInfoProviders);

                // now strip out any features whose assembly provides no license info
                this._features = new List<IFeature>(this._features.Where(x =>
                    licensedAssemblies.Contains(x.GetType().Assembly.FullName)));
            }
        }

        /// <summary>
        /// Loads the assembly.
        /// </summary>
        /// <param name="fileName">Name.</param>
        /// <returns>The loaded assembly</returns>
        [SuppressMessage("Microsoft.Reliability", "CA2001:AvoidCallingProblematicMethods", MessageId = "System.Reflection.Assembly.LoadFrom", Justification = "The assembly must be loaded from a file in order for it's Location property to be set, which is needed for the PluginCatalog.")]
        private static Assembly LoadAssembly(string fileName)
        {
            try
            {
                // LoadFrom is used so that Location is set for PluginCatalog. Only load and
                // image-format failures are turned into null; any other exception propagates to
                // the caller.
                return Assembly.LoadFrom(fileName);
            }
            catch (FileLoadException ex)
            {
                Log.Warn(string.Format(CultureInfo.InvariantCulture, "FileLoadException caught while loading DLL {0}", fileName), ex);
                return null;
            }
            catch (BadImageFormatException ex)
            {
                Log.Warn(string.Format(CultureInfo.InvariantCulture, "BadImageFormatException caught while loading DLL {0}", fileName), ex);
                return null;
            }
        }

        /// <summary>
        /// Get the licensing info provider for the specified assembly (if any)
        /// </summary>
        /// <param name="assembly">Assembly to search licensing info for.</param>
        /// <returns>Licensing info provider.</returns>
        public ILicenseInfoProvider GetLicenseInfoProviderForAssembly(Assembly assembly)
        {
            // Throws NullReferenceException if LoadAvailableFeatures has not yet filled the
            // providers. The first provider whose assembly full name matches is returned.
            return this._licenseInfoProviders.FirstOrDefault(x => x.GetType().Assembly.FullName == assembly.FullName);
        }

        /// <summary>
        /// Gets the license info providers.
        /// </summary>
        /// <value>The license info providers.</value>
        public IEnumerable<ILicenseInfoProvider> LicenseInfoProviders
        {
            // Null until LoadAvailableFeatures has run, unlike Features, which falls back to an
            // empty sequence.
            get { return this._licenseInfoProviders; }
        }
    }
}
