namespace GarbeNix.Common.Parameterization
{
    #region

    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Linq.Expressions;
    using System.Threading;
    using System.Xml;
    using System.Xml.Linq;

    using log4net;

    using GarbeNix.Common.Helper;

    using EnumerableExtensions = GarbeNix.Common.Helper.EnumerableExtensions;

    #endregion

    /// <summary>The parameterization provider base.</summary>
    public abstract class ParameterizationProviderBase : IParameterizationProvider
    {
        #region Constants and Fields

        /// <summary>The default parameter set file extension.</summary>
        public const string DefaultParameterSetFileExtension = ".xml";

        /// <summary>The _parameter set.</summary>
        private readonly IParameterSet _parameterSet;

        /// <summary>The _parameter set id.</summary>
        private readonly Guid _parameterSetId;

        /// <summary>The _target type.</summary>
        private readonly Type _targetType;

        /// <summary>The _initialized.</summary>
        private bool _initialized;

        #endregion

        #region Static Fields

        /// <summary>The static locker.</summary>
        [SuppressMessage(
            "Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields", Justification = "Used for default setting sets")]
        private static readonly object StaticLocker = new object();

        /// <summary>The log.</summary>
        private static readonly ILog Log = LogManager.GetLogger(typeof(ParameterizationProviderBase));

        #endregion

        #region Properties

        /// <summary>Gets the file extension.</summary>
        public virtual string FileExtension
        {
            get
            {
                return ".xml";
            }
        }

        /// <summary>Gets the parameters.</summary>
        public virtual IEnumerable<IParameter> Parameters
        {
            get
            {
                // This is an iterator, so Initialize runs when enumeration starts, not when the
                // property is read.
                Initialize();
                if (_parameterSet == null)
                {
                    yield break;
                }
                foreach (IParameter parameter in _parameterSet.Parameters)
                {
                    yield return parameter;
                }
            }
        }

        /// <summary>Gets the special folder path extension.</summary>
        public abstract string SpecialFolderPathExtension { get; }

        #endregion

        #region Constructors and Destructors

        /// <summary>Initializes a new instance of the <see cref="ParameterizationProviderBase"/> class.</summary>
        /// <param name="parameterSetId">The parameter set id.</param>
        /// <param name="targetType">The target type.</param>
        /// <exception cref="ArgumentNullException">Thrown when <paramref name="targetType"/> is null.</exception>
        protected ParameterizationProviderBase(Guid parameterSetId, Type targetType)
        {
            if (targetType == null)
            {
                throw new ArgumentNullException("targetType");
            }

            _parameterSetId = parameterSetId;
            _targetType = targetType;

            // Create an empty parameter set to use as defaults
            _parameterSet = new ParameterSet();
        }

        #endregion

        /// <summary>Gets the directory path.</summary>
        /// <returns>The get directory path.</returns>
        private string GetDirectoryPath()
        {
            var uri = new UriBuilder(_targetType.Assembly.CodeBase);
            return Path.GetDirectoryName(Uri.UnescapeDataString(uri.Path));
        }

        #region Public methods

        /// <summary>Get a strongly typed parameter.</summary>
        /// <param name="property">Property to retrieve.</param>
        /// <typeparam name="T">Return type of the provided expression.</typeparam>
        /// <returns>The typed parameter value.</returns>
        /// <exception cref="ArgumentNullException">Thrown when <paramref name="property"/> is null.</exception>
        public T GetTypedParameter<T>(Expression<Func<T>> property)
        {
            if (property == null)
            {
                throw new ArgumentNullException("property");
            }

            // Compiling and invoking the expression yields the property's current value, which
            // becomes the default. If it returns 30 and no set stores a value, 30 is returned.
            Func<T> func = property.Compile();
            return GetTypedParameter(property, func.Invoke());
        }

        /// <summary>Gets a strongly typed parameter out of the parameter set.</summary>
        /// <returns>The requested parameter, </returns>
        /// <param name="property">An expression referring to the value of the parameter that should be retrieved.</param>
        /// <param name="defaultValue">The value to be provided if no value is stored in the configuration.</param>
        /// <typeparam name="T">The parameter type.</typeparam>
        /// <exception cref="ArgumentNullException">Thrown when <paramref name="property"/> is null.</exception>
        public T GetTypedParameter<T>(Expression<Func<T>> property, T defaultValue)
        {
            if (property == null)
            {
                throw new ArgumentNullException("property");
            }

            // The files are loaded lazily on the first typed lookup.
            Initialize();
            return _parameterSet.GetTypedParameter(property, defaultValue);
        }

        /// <summary>Initializes the parameterization provider.</summary>
        public void Initialize()
        {
            // The lock is static, so every provider in the process initializes one at a time, even
            // ones for different set ids. The flag is per instance, so each instance loads its
            // files once.
            Monitor.Enter(StaticLocker);
            try
            {
                if (_initialized)
                {
                    return;
                }

                // _initialized is set only at the end of InitializeInternal, so if loading throws,
                // the next call tries again.
                InitializeInternal();
            }
            finally
            {
                Monitor.Exit(StaticLocker);
            }
        }

        #endregion

        #region Private methods

        /// <summary>The get all set file names.</summary>
        /// <param name="paths">The paths.</param>
        /// <returns>The <see cref="ICollection"/> with the file names fit for a set.</returns>
        private static IList<IParameterSet> GetAllSetFileNames(IEnumerable<string> paths)
        {
            var parameterSets = new List<IParameterSet>();

            foreach (var path in paths)
            {
                // Parse a file into an element
                XElement element;
                try
                {
                    // A file that cannot be read or is not well-formed XML is logged and skipped,
                    // so one bad file never stops the others. Exceptions other than XmlException
                    // and IOException are not caught here.
                    element = XElement.Parse(File.ReadAllText(path));
                }
                catch (XmlException exception)
                {
                    Log.Warn(string.Format(CultureInfo.CurrentCulture, Alerts.ParameterSetCorrupted, path), exception);
                    continue;
                }
                catch (IOException exception)
                {
                    Log.Warn(string.Format(CultureInfo.CurrentCulture, Alerts.ParameterSetCorrupted, path), exception);
                    continue;
                }

                // Create a parameter set off an element
                var set = new ParameterSet();
                try
                {
                    // A file that parses as XML but not as a parameter set is also skipped with a
                    // warning.
                    set.FromXElement(element);
                }
                catch (InvalidDataException exception)
                {
                    Log.Warn(string.Format(CultureInfo.CurrentCulture, Alerts.ParameterSetCorrupted, path), exception);
                    continue;
                }

                // Add it to the list
                parameterSets.Add(set);
            }

            // This is empty when no files were found or none could be loaded.
            return parameterSets;
        }

        /// <summary>Tries to fetch parameter set from a path.</summary>
        /// <param name="path">The path.</param>
        /// <param name="returnValue">The return value.</param>
        private void GetXmlFilesInPath(string path, ICollection<string> returnValue)
        {
            // Sanity check
            if (string.IsNullOrWhiteSpace(path))
            {
                // A null, empty or whitespace path contributes no files.
                return;
            }

            try
            {
                // Make sure the location exists
                if (!Directory.Exists(path))
                {
                    // A missing folder is not an error and simply contributes nothing.
                    return;
                }

                // Iterate over the path and all its sub-diretories
                EnumerableExtensions.Each(Directory.GetFiles(path, '*' + FileExtension, SearchOption.AllDirectories), returnValue.Add);
            }
            catch (IOException)
            {
                // This can happen if long paths are used. Just ignore any paths that are too long.
            }
            catch (UnauthorizedAccessException)
            {
                // This can happen if a sub-directory may not be accessed. Just ignore the path then.
            }
        }

        /// <summary>The get xml files in path.</summary>
        /// <param name="specialFolder">The special folder.</param>
        /// <param name="returnValue">The return value.</param>
        private void GetXmlFilesInPath(Environment.SpecialFolder specialFolder, ICollection<string> returnValue)
        {
            // Get the location of the folder
            try
            {
                // The leading backslash is trimmed because Path.Combine returns the second
                // argument alone when it is rooted. "\Vendor\App" would otherwise replace the
                // special folder path entirely.
                string specialFolderPath = Path.Combine(Environment.GetFolderPath(specialFolder), SpecialFolderPathExtension.TrimStart(new[] { '\\' }));
                GetXmlFilesInPath(specialFolderPath, returnValue);
            }
            catch (ArgumentException)
            {
                // This can happen if an invalid special folder is used. Just ignore the folder then
            }
            catch (PlatformNotSupportedException)
            {
                // This will happen if a platform doesn't support a specific special folder. Simply ignore it
            }
        }

        /// <summary>The initialize internal.</summary>
        private void InitializeInternal()
        {
            // Files are gathered from the program folder, then shared application data, then the
            // user's documents. General sets (no id, or Guid.Empty) are merged first and sets
            // matching _parameterSetId after them, so the id-specific values are applied last.
            var allPaths = new List<string>();
            
            // Add all files of all sets that can be found from all given locations
            GetXmlFilesInPath(GetDirectoryPath(), allPaths);
            GetXmlFilesInPath(Environment.SpecialFolder.CommonApplicationData, allPaths);
            GetXmlFilesInPath(Environment.SpecialFolder.Personal, allPaths);

            // Extract proper sets
            IList<IParameterSet> allSets = GetAllSetFileNames(allPaths);

            // Merge the sets without a unique id first
            MergeSets(allSets, set => !set.UniqueId.HasValue || set.UniqueId.Value == Guid.Empty);

            // Then merge all sets with the correct unique id
            MergeSets(allSets, set => set.UniqueId.HasValue && set.UniqueId.Value == _parameterSetId);

            _initialized = true;
        }

        /// <summary>The merge sets.</summary>
        /// <param name="allSets">The all sets.</param>
        /// <param name="compare">The comparison.</param>
        private void MergeSets(IEnumerable<IParameterSet> allSets, Predicate<IParameterSet> compare)
        {
            // Sets are merged in the order their files were found within each phase.
            EnumerableExtensions.Each(allSets.Where(set => compare(set)), set => _parameterSet.MergeFrom(set, true));
        }

        #endregion
    }
}
