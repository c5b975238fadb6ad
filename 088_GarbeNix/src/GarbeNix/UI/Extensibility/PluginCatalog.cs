/*
 * Records which plugin assemblies supply features and license providers, so a later start can
 * recreate them by type name instead of scanning. One constructor builds the catalog from already
 * loaded feature and licenser instances plus the DLL files found, and Persist writes it to
 * PluginCatalog.xml. The other constructor reads that file back. IsUpToDate then compares it with
 * the current DLL list and with each file's size and last write time, and only when everything
 * matches does it load the assemblies and create the objects that Features and
 * LicenseInfoProviders return.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml;
using System.Xml.Linq;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility
{
    internal class PluginCatalog
    {
        /// <summary>
        /// Set only by the cache-reading constructor; IsUpToDate compares the cached file names
        /// against it.
        /// </summary>
        private readonly IEnumerable<string> _availableDllFileNames;
        private readonly List<PluginCatalogItem> _catalogItems = new List<PluginCatalogItem>();
        private static readonly string CacheFile = CoreStorageProvider.Path + "PluginCatalog.xml";
        /// <summary>
        /// Both lists stay null until IsUpToDate returns true, so the two properties return null
        /// before that.
        /// </summary>
        private List<IFeature> _features;
        private List<ILicenseInfoProvider> _licenseInfoProviders;

        public PluginCatalog(IEnumerable<IFeature> features, IEnumerable<ILicenseInfoProvider> licensers, IEnumerable<string> availableDllFileNames)
        {
            var licenseDictionary = new Dictionary<string, ILicenseInfoProvider>();
            var catalogItems = new Dictionary<string, PluginCatalogItem>();

            // Providers are keyed by their assembly's full name, so each feature is matched to a
            // licenser from its own assembly.
            foreach (var licenser in licensers)
            {
                var licenserAssembly = licenser.GetType().Assembly;
                licenseDictionary.AddIfNotExists(licenserAssembly.FullName, licenser);
            }

            foreach (var feature in features)
            {
                var featureType = feature.GetType();
                var featureAssembly = featureType.Assembly;
                PluginCatalogItem item;
                ILicenseInfoProvider licenser;

                // An item is created on the first feature of an assembly, and only if that
                // assembly also has a license provider; features from assemblies without one get
                // no item and stay out of the catalog. Example: two features in one licensed
                // assembly give a single item whose TypeNames holds both type names.
                if (!catalogItems.TryGetValue(featureAssembly.FullName, out item) &&
                    licenseDictionary.TryGetValue(featureAssembly.FullName, out licenser))
                {
                    var file = new FileInfo(featureAssembly.Location);
                    item = new PluginCatalogItem(featureAssembly.Location, file.Length, file.LastWriteTimeUtc, licenser.GetType().FullName);
                    catalogItems.Add(featureAssembly.FullName, item);
                }

                if (item != null)
                {
                    item.TypeNames.Add(featureType.FullName);
                }
            }

            // Files already covered by a feature item are skipped by comparing full paths. The
            // filter is lazy and is checked again as each file is added, so a path listed twice is
            // added once.
            var availableDllFiles = availableDllFileNames
                .Select(x => new FileInfo(x))
                .Where(availableDllFile => catalogItems.All(x => x.Value.AssemblyFileName != availableDllFile.FullName));

            foreach (var availableDllFile in availableDllFiles)
            {
                // These entries have an empty license type name and no type names, yet they still
                // count toward the file list that IsUpToDate compares.
                catalogItems.Add(availableDllFile.FullName, new PluginCatalogItem(availableDllFile.FullName, availableDllFile.Length, availableDllFile.LastWriteTimeUtc, string.Empty));
            }

            _catalogItems.AddRange(catalogItems.Values);
        }

        /// <summary>
        /// Does not scan or load any assembly; it only reads the cache, if present, for IsUpToDate
        /// to check.
        /// </summary>
        public PluginCatalog(IEnumerable<string> availableDllFileNames)
        {
            if (File.Exists(CacheFile))
            {
                try
                {
                    // A failed read leaves the catalog empty or only partly filled; with no items,
                    // IsUpToDate returns false.
                    LoadContentFrom(CacheFile);
                }
                catch (InvalidDataException)
                {
                    //Sometimes the cached file is corrupt. If that happens we just skip using it.
                }
                catch (XmlException)
                {
                    //Sometimes the cached file is corrupt. If that happens we just skip using it.
                }
                catch (IOException)
                {
                    //This could happen when writing or reading this file already in progress (or for some other reason).
                    //It's OK this is optimization only.
                }
            }

            _availableDllFileNames = availableDllFileNames;
        }

        private void LoadContentFrom(string fileName)
        {
            using (var fs = new FileStream(fileName, FileMode.Open, FileAccess.Read))
            {
                var document = XDocument.Load(fs);
                if (document.Root != null)
                {
                    document.Root.Elements().Each(x => _catalogItems.Add(new PluginCatalogItem(x)));
                }
            }
        }

        public void Persist()
        {
            // FileMode.Create truncates any existing cache, so the file holds just the current
            // items, each as an AvailableDll element.
            using (var fs = new FileStream(CacheFile, FileMode.Create, FileAccess.Write))
            {
                var root = new XElement("PluginCatalog");
                var document = new XDocument(root);
                _catalogItems.Each(x => root.Add(x.ToXElement()));
                document.Save(fs);
            }
        }

        public bool IsUpToDate()
        {
            // An empty catalog, such as after a missing or unreadable cache, is never up to date.
            if (_catalogItems.Count == 0) { return false; }

            // Validate that the list of all available plugins matches the plugins in the PluginCatalog.xml.
            // If the lists don't match, we need to reload all the assemblies.
            var availableDllFileNamesHashSet = new HashSet<string>(_catalogItems.Select(x => x.AssemblyFileName));
            // The symmetric difference keeps names found in only one of the two sets. Example:
            // cached {a.dll, b.dll} and available {a.dll, c.dll} leave {b.dll, c.dll}, a count of
            // 2, so the catalog is stale. The default string comparer is case-sensitive.
            availableDllFileNamesHashSet.SymmetricExceptWith(new HashSet<string>(_availableDllFileNames));
            
            if (availableDllFileNamesHashSet.Count > 0) { return false; }

            foreach (var catalogItem in _catalogItems)
            {
                if (!File.Exists(catalogItem.AssemblyFileName)) { return false; }
                
                var file = new FileInfo(catalogItem.AssemblyFileName);
                var fileDateTime = file.LastWriteTimeUtc;

                // Size and UTC last write time must both equal the recorded values; any change to
                // a single plugin file makes the whole catalog stale.
                if (file.Length != catalogItem.FileSize || fileDateTime != catalogItem.LastModificationTime)
                {
                    return false;
                }
            }
            // Loading happens only on this path, so callers must get true from IsUpToDate before
            // reading Features or LicenseInfoProviders.
            LoadFeaturesAndLicenseProviders();
            return true;
        }

        public IEnumerable<IFeature> Features
        {
            get { return _features; }
        }

        public IEnumerable<ILicenseInfoProvider> LicenseInfoProviders
        {
            get { return _licenseInfoProviders; }
        }

        [SuppressMessage("Microsoft.Reliability", "CA2001:AvoidCallingProblematicMethods", MessageId = "System.Reflection.Assembly.LoadFrom", Justification = "LoadFrom required because otherwise WPF resource location errors occur.")]
        private void LoadFeaturesAndLicenseProviders()
        {
            // Fresh lists replace any earlier ones, so repeated calls do not duplicate entries.
            _features = new List<IFeature>();
            _licenseInfoProviders = new List<ILicenseInfoProvider>();

            foreach (var catalog in _catalogItems)
            {
                // Every item's assembly is loaded, including entries with no license type or
                // feature types.
                var assembly = Assembly.LoadFrom(catalog.AssemblyFileName);
                if (!string.IsNullOrEmpty(catalog.LicenseTypeName))
                {
                    // Each named type is created through its parameterless constructor; if the
                    // assembly no longer contains the named type, GetType returns null and
                    // CreateInstance throws.
                    _licenseInfoProviders.Add(Activator.CreateInstance(assembly.GetType(catalog.LicenseTypeName)) as ILicenseInfoProvider);
                }

                //Get a reference to each referenced feature type, in this assembly.
                foreach (var feature in catalog.TypeNames.Select(typeName => Activator.CreateInstance(assembly.GetType(typeName))).OfType<IFeature>())
                {
                    _features.Add(feature);
                }
            }
        }
    }

    /// <summary>
    /// One catalog entry: an assembly path, the size and last write time used to detect changes,
    /// the license provider type name (empty when there is none) and the feature type names to
    /// create.
    /// </summary>
    internal class PluginCatalogItem
    {
        public string AssemblyFileName { get; private set; }
        public long FileSize { get; private set; }
        public DateTime LastModificationTime { get; private set; }
        public string LicenseTypeName { get; private set; }
        public List<string> TypeNames { get; private set; }

        public PluginCatalogItem(string assemblyFileName, long fileSize, DateTime lastModificationTime, string licenseTypeName)
        {
            // A null license name is rejected but an empty one is allowed, which is how entries
            // without a license provider are stored.
            if (licenseTypeName == null) { throw new ArgumentNullException("licenseTypeName"); }
            if (string.IsNullOrWhiteSpace(assemblyFileName)) { throw new ArgumentNullException("assemblyFileName"); }

            TypeNames = new List<string>();
            LicenseTypeName = licenseTypeName;
            FileSize = fileSize;
            LastModificationTime = lastModificationTime;
            AssemblyFileName = assemblyFileName;
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "TypeNames", Justification = "Spelling is correct")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "PluginCatalogItem", Justification = "Spelling is correct")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "lastModificationTime", Justification = "Spelling is correct")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "fileSize", Justification = "Spelling is correct")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "licenseTypeName", Justification = "Spelling is correct")]
        [Localizable(false)]
        public PluginCatalogItem(XElement element)
        {
            if (element == null) { throw new ArgumentNullException("element"); }

            // Each attribute is required and read in order; the first missing or unparsable one
            // throws InvalidDataException, which the catalog's cache-reading constructor catches.
            if (!element.StoreChildAttribute("fileName", x => AssemblyFileName = x))
            {
                throw new InvalidDataException("fileName attribute was not found while loading a PluginCatalogItem");
            }

            if (!element.ParseChildAttribute("lastModificationTime", XAttributeParsers.DateTime(x => LastModificationTime = x)))
            {
                throw new InvalidDataException("lastModificationTime attribute was not found or was not valid while loading a PluginCatalogItem");
            }

            if (!element.ParseChildAttribute("fileSize", XAttributeParsers.Int64(x => FileSize = x)))
            {
                throw new InvalidDataException("fileSize attribute was not found or was not valid while loading a PluginCatalogItem");
            }

            if (!element.StoreChildAttribute("licenseTypeName", x => LicenseTypeName = x))
            {
                throw new InvalidDataException("licenseTypeName attribute was not found or was not valid while loading a PluginCatalogItem");
            }

            // Only the first TypeNames child is used; an empty one gives an empty list.
            var typeNamesElement = element.Elements("TypeNames").FirstOrDefault();

            if (typeNamesElement == null)
            { 
                throw new InvalidDataException("TypeNames node was not found while loading a PluginCatalogItem");
            }

            // Type names are stored as element names, encoded so that a nested type's '+' or a
            // generic's '`' still forms a valid XML name.
            TypeNames = typeNamesElement.Elements().Select(x => XmlConvert.DecodeName(x.Name.LocalName)).ToList();
        }

        [Localizable(false)]
        public XElement ToXElement()
        {
            // The attribute names match those the XML constructor reads, so an item survives
            // Persist followed by the cache-reading constructor.
            return new XElement(
                "AvailableDll",
                XAttributeProducers.ToXAttribute(AssemblyFileName, "fileName"),
                XAttributeProducers.ToXAttribute(LastModificationTime, "lastModificationTime"),
                XAttributeProducers.ToXAttribute(FileSize, "fileSize"),
                XAttributeProducers.ToXAttribute(LicenseTypeName, "licenseTypeName"),
                GetTypeNamesElement());
        }

        private XElement GetTypeNamesElement()
        {
            var element = new XElement("TypeNames");
            TypeNames.Each(x => element.Add(new XElement(XmlConvert.EncodeLocalName(x))));
            return element;
        }

        /// <summary>
        /// XORs only the path, time and size; Equals also compares the license name, and equal
        /// items still get equal hashes because they share these three values.
        /// </summary>
        public override int GetHashCode()
        {
            return AssemblyFileName.GetHashCode() ^ LastModificationTime.GetHashCode() ^ FileSize.GetHashCode();
        }

        /// <summary>
        /// TypeNames are not compared, so two entries for the same file that differ only in their
        /// feature types count as equal.
        /// </summary>
        public override bool Equals(object obj)
        {
            var item = obj as PluginCatalogItem;

            return item != null &&
                   FileSize == item.FileSize &&
                   LastModificationTime == item.LastModificationTime &&
                   AssemblyFileName == item.AssemblyFileName &&
                   LicenseTypeName == item.LicenseTypeName;
        }
    }
}
