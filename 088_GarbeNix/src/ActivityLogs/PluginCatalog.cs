/*
 * Caches which plugin DLLs hold feature and license-provider types, so a later start can recreate
 * them by reflection instead of scanning. The first constructor builds catalog items from live
 * feature and license objects plus the remaining DLL paths, and Persist writes them to an XML
 * file. The second constructor reads that file, and IsUpToDate compares it with the current DLL
 * list, file sizes and UTC write times. Only when IsUpToDate returns true does it load the
 * assemblies and fill Features and LicenseProviders, which stay null otherwise.
 */
namespace ActivityLogs
{
    using GarbeNix.Common.Helper;
    using GarbeNix.UI.Extensibility.Interfaces;
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Xml;
    using System.Xml.Linq;

    internal class PluginCatalog
    {
        /// <summary>
        /// The storage path and file name are joined by plain string concatenation, with no
        /// separator added.
        /// </summary>
        private static readonly string FeatureXmlCachePath =
            CoreStorageProvider.Path + "PluginCatalog.xml";

        /// <summary>
        /// Set only by the cache-reading constructor, and used by IsUpToDate as the current set of
        /// DLL paths.
        /// </summary>
        private readonly IEnumerable<string> _availableDllFileNames;

        private readonly List<CatalogItem> _catalogItems = new List<CatalogItem>();

        /// <summary>
        /// Remains null until a successful IsUpToDate call fills it.
        /// </summary>
        private List<IFeature> _features;

        private List<ILicenseInfoProvider> _licenseProviders;

        public PluginCatalog(
            IEnumerable<IFeature> features,
            IEnumerable<ILicenseInfoProvider> licensers,
            IEnumerable<string> availableDllFileNames)
        {
            var licenseProvidersByAssemblyName = new Dictionary<string, ILicenseInfoProvider>();
            var catalogItems = new Dictionary<string, CatalogItem>();
            
            foreach (var licenseProvider in licensers)
            {
                var assembly = licenseProvider.GetType().Assembly;
                licenseProvidersByAssemblyName.AddIfNotExists(assembly.FullName, licenseProvider);
            }

            foreach (var feature in features)
            {
                var featureType = feature.GetType();
                var assembly = featureType.Assembly;
                CatalogItem catalogItem;

                // One catalog item is made per assembly, and only if that assembly also supplied a
                // license provider; features from other assemblies leave catalogItem null and are
                // not recorded. For example, an assembly with features F1 and F2 and license type
                // L yields one item listing F1 and F2 with L.
                if (!catalogItems.TryGetValue(
                    assembly.FullName,
                    out catalogItem))
                {
                    ILicenseInfoProvider licenser;
                    if (licenseProvidersByAssemblyName
                        .TryGetValue(assembly.FullName, out licenser))
                    {
                        var assemblyFile = new FileInfo(assembly.Location);
                        catalogItem = new CatalogItem(
                            assembly.Location,
                            assemblyFile.Length,
                            assemblyFile.LastWriteTimeUtc,
                            licenser.GetType().FullName);
                         
                        catalogItems.Add(assembly.FullName, catalogItem);
                    }
                }

                if (catalogItem != null)
                {
                    catalogItem.TypeNames.Add(featureType.FullName);
                }
            }

            // Also add all other DLLs
            foreach (var availableDllFile in availableDllFileNames.Select(x => new FileInfo(x)).Where(
                availableDllFile => catalogItems.All(
                    x => x.Value.AssemblyFileName != availableDllFile.FullName)))
            {
                catalogItems.Add(
                    availableDllFile.FullName,
                    new CatalogItem(
                        availableDllFile.FullName,
                        availableDllFile.Length,
                        availableDllFile.LastWriteTimeUtc,
                        string.Empty));
            }

            _catalogItems.AddRange(catalogItems.Values);
        }

        public PluginCatalog(IEnumerable<string> availableDllFileNames)
        {
            // A cache that is malformed or unreadable through these three exception types leaves
            // the catalog empty, which IsUpToDate then reports as stale; other exceptions
            // propagate.
            if (File.Exists(FeatureXmlCachePath))
            {
                try
                {
                    LoadContentFrom(FeatureXmlCachePath);
                }
                catch (InvalidDataException)
                {
                }
                catch (XmlException)
                {
                }
                catch (IOException)
                {
                }
            }

            _availableDllFileNames = availableDllFileNames;
        }

        public IEnumerable<IFeature> Features
        {
            get
            {
                return _features;
            }
        }

        public IEnumerable<ILicenseInfoProvider> LicenseProviders
        {
            get
            {
                return _licenseProviders;
            }
        }

        public bool IsUpToDate()
        {
            // No cached items means there is nothing to reuse.
            if (_catalogItems.Count == 0)
            {
                return false;
            }

            var availableFileNames = new HashSet<string>(_catalogItems.Select(x => x.AssemblyFileName));
            // The symmetric difference keeps names found in only one set; for example cached {a,
            // b} against current {b, c} leaves {a, c}, so the catalog is stale. Comparison is
            // exact and case-sensitive.
            availableFileNames.SymmetricExceptWith(new HashSet<string>(_availableDllFileNames));

            if (availableFileNames.Count > 0)
            {
                return false;
            }

            foreach (var catalogItem in _catalogItems)
            {
                if (!File.Exists(catalogItem.AssemblyFileName))
                {
                    return false;
                }

                var fileInfo = new FileInfo(catalogItem.AssemblyFileName);

                var fileTime = fileInfo.LastWriteTimeUtc;

                // Size and UTC write time must equal the cached values exactly, so any rebuild or
                // touch of a DLL forces a rescan.
                if (fileInfo.Length != catalogItem.FileSize ||
                    fileTime != catalogItem.LastModificationTime)
                {
                    return false;
                }
            }

            // Loading assemblies is a side effect of a successful check, which is why Features is
            // only filled after this returns true.
            LoadFeaturesAndLicenseProviders();
            return true;
        }

        public void Persist()
        {
            // FileMode.Create replaces any existing cache file.
            using (var stream = new FileStream(FeatureXmlCachePath, FileMode.Create, FileAccess.Write))
            {
                var featuresElement = new XElement("PluginCatalog");
                var document = new XDocument(featuresElement);
                _catalogItems.Each(x => featuresElement.Add(x.ToXElement()));
                document.Save(stream);
            }
        }

        private void LoadContentFrom(string fileName)
        {
            using (var stream = new FileStream(fileName, FileMode.Open, FileAccess.Read))
            using (var reader = XmlReader.Create(stream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }))
            {
                var document = XDocument.Load(reader);

                if (document.Root != null)
                {
                    // Every child of the root becomes a catalog item; the root's own name is not
                    // checked.
                    document.Root.Elements().Each(x => _catalogItems.Add(new CatalogItem(x)));
                }
            }
        }

        [SuppressMessage(
            "Microsoft.Reliability",
            "CA2001:AvoidCallingProblematicMethods",
            MessageId = "System.Reflection.Assembly.LoadFrom",
            Justification = "LoadFrom required because otherwise WPF resource location errors occur.")]
        private void LoadFeaturesAndLicenseProviders()
        {
            _features = new List<IFeature>();
            _licenseProviders = new List<ILicenseInfoProvider>();

            foreach (var catalogItem in _catalogItems)
            {
                // Every catalog item's assembly is loaded by path, including the items with no
                // license or feature types.
                var assembly = Assembly.LoadFrom(catalogItem.AssemblyFileName);

                if (!string.IsNullOrEmpty(catalogItem.LicenseTypeName))
                {
                    // The license type is looked up by full name in that assembly and created with
                    // its parameterless constructor.
                    var licenseProvider = Activator.CreateInstance(assembly.GetType(
                        catalogItem.LicenseTypeName)) as ILicenseInfoProvider;

                    _licenseProviders.Add(licenseProvider);
                }

                foreach (var feature in catalogItem.TypeNames
                    .Select(x => Activator.CreateInstance(assembly.GetType(x)))
                    .OfType<IFeature>())
                {
                    _features.Add(feature);
                }
            }
        }
    }
}
