using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using GarbeNix.Common.Composition;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Composition
{
    /// <summary>
    /// Provides services for managing possible elements for composition and maintaining discovered extensions.
    /// </summary>
    public class ElementManager : ComposableFactory<ITestElementCatalog>
    {
        /// <summary>
        /// The single shared instance.
        /// </summary>
        private static ElementManager s_instance;

        /// <summary>
        /// Private storage of assertion factories discovered.
        /// </summary>
        readonly Dictionary<Guid, IElementFactory<ITestAssertion>> _assertionFactories = new Dictionary<Guid, IElementFactory<ITestAssertion>>();

        /// <summary>
        /// Private storage of asset factories discovered.
        /// </summary>
        readonly Dictionary<Guid, IElementFactory<ITestAsset>> _assetFactories = new Dictionary<Guid, IElementFactory<ITestAsset>>();

        /// <summary>
        /// Private storage of asset gatherers discovered.
        /// </summary>
        readonly Dictionary<Guid, ITestAssetGatherer> _assetGatherers = new Dictionary<Guid, ITestAssetGatherer>();

        /// <summary>
        /// Private storage of test step factories discovered.
        /// </summary>
        readonly Dictionary<Guid, IElementFactory<ITestStepAction>> _testStepFactories = new Dictionary<Guid, IElementFactory<ITestStepAction>>();

        /// <summary>
        /// Private storage of test suite wizard factories.
        /// </summary>
        readonly IList<ITestSuiteWizardFactory> _testSuiteWizardFactories = new List<ITestSuiteWizardFactory>();

        /// <summary>
        /// Private storage of test Idle Detect Exceptions.
        /// </summary>
        readonly IList<Type> _testExceptions = new List<Type>();

        /// <summary>
        /// Prevents a default instance of the <see cref="ElementManager"/> class from being created.
        /// </summary>
        private ElementManager()
        {
            // Location may be empty for assemblies loaded from bytes; in that case the default
            // search path is kept.
            string loc = typeof(ElementManager).Assembly.Location;
            if (!string.IsNullOrEmpty(loc))
            {
                // Plug-in discovery looks in the folder holding this assembly, so extension
                // assemblies must be deployed beside it.
                CustomSearchPath = Path.GetDirectoryName(loc);
            }
        }

        /// <summary>
        /// Synchronizes the initialization of the shared instance.
        /// </summary>
        static readonly object sSentinelLock = new object();

        /// <summary>
        /// Initializes the <see cref="ElementManager"/> class.
        /// </summary>
        public static void Initialize()
        {
            // Every public entry point calls this, so the lock is taken on each access; the null
            // check inside keeps construction and part loading to a single run.
            lock (sSentinelLock)
            {
                if (s_instance != null)
                {
                    return; // Ensure this is only initialized once
                }
                // Avoid race conditions
                s_instance = new ElementManager();
                s_instance.LoadParts();
            }
        }

        /// <summary>
        /// Composes the entries.
        /// </summary>
        /// <param name="entries">The entries.</param>
        /// <devdoc>Used for LegiTest Idle Detect test project.</devdoc>
        internal static void ComposeEntries(IEnumerable<ITestElementCatalog> entries)
        {
            // Initialization must precede composing so that s_instance exists; the extra entries
            // are then merged and the dictionaries rebuilt.
            Initialize();

            s_instance.ComposeFrom(entries);
            s_instance.AssignParts();
        }

        /// <summary>
        /// Loads the part.
        /// </summary>
        private void LoadParts()
        {
            AssignParts();
        }

        /// <summary>
        /// Assigns the parts.
        /// </summary>
        private void AssignParts()
        {
            // Only the two lists are cleared; the dictionaries are overwritten by key, so entries
            // from earlier catalogs that are absent now remain registered.
            _testSuiteWizardFactories.Clear();
            _testExceptions.Clear();
            Entries.Each(factory =>
            {
                // Keyed assignment means a later catalog with the same type id silently replaces
                // an earlier factory instead of throwing on duplicates.
                factory.AssertionFactories.Each(x => _assertionFactories[x.UniqueTypeId] = x);
                factory.AssetFactories.Each(x => _assetFactories[x.UniqueTypeId] = x);
                // Gatherers are keyed by the asset type they serve, so at most one gatherer exists
                // per asset type and the last one assigned wins.
                factory.AssetGatherers.Each(x => _assetGatherers[x.CompatibleAssetTypeUniqueId] = x);
                factory.TestStepFactories.Each(x => _testStepFactories[x.UniqueTypeId] = x);
                factory.TestSuiteWizardFactories.Each(x => _testSuiteWizardFactories.Add(x));
                factory.TestExceptions.Each(x => _testExceptions.Add(x));
            });
        }

        /// <summary>
        /// Gets the AssetGatherer instance for a given asset.
        /// </summary>
        /// <param name="asset">The asset.</param>
        /// <returns>An instance of an asset gatherer that supports the given asset or null.</returns>
        [SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters", Justification = "Makes intent clearer.")]
        public static ITestAssetGatherer GetAssetGatherer(ITestAsset asset)
        {
            if (asset == null)
            {
                throw new ArgumentNullException("asset");
            }

            Initialize();
            ITestAssetGatherer instance;
            // The lookup uses the asset's type id, which matches the key used in AssignParts, so
            // this agrees with the Guid overload.
            return s_instance._assetGatherers.TryGetValue(asset.UniqueTypeId, out instance) ? instance : null;
        }

        /// <summary>
        /// Gets the AssetGatherer instance for a given asset type.
        /// </summary>
        /// <param name="uniqueTypeId">The unique asset type identifier.</param>
        /// <returns>An instance of an asset gatherer that supports the given asset or null.</returns>
        public static ITestAssetGatherer GetAssetGatherer(Guid uniqueTypeId)
        {
            Initialize();
            ITestAssetGatherer instance;
            return s_instance._assetGatherers.TryGetValue(uniqueTypeId, out instance) ? instance : null;
        }

        /// <summary>
        /// Gets the asset gathers.
        /// </summary>
        /// <value>The asset gathers.</value>
        public static IEnumerable<ITestAssetGatherer> AssetGatherers
        {
            get
            {
                Initialize();
                // The live dictionary value collection is returned, so a later ComposeEntries call
                // is visible to anyone still holding it.
                return s_instance._assetGatherers.Values;
            }
        }

        /// <summary>
        /// Gets the TestExceptions
        /// </summary>
        /// <devdoc>Used for the LegiTest Idle Detect test.</devdoc>
        public static IEnumerable<Type> TestExceptions
        {
            get
            {
                Initialize();
                return s_instance._testExceptions;
            }
        }

        /// <summary>
        /// Gets the test assertions, sorted by category.
        /// </summary>
        /// <value>The assertions.</value>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures",
            Justification = "Alias interface not beneficial")]
        public static IEnumerable<IElementFactory<ITestAssertion>> Assertions
        {
            // Only listable factories are returned, while lookup by id and creation still use the
            // full dictionary.
            get { Initialize(); return s_instance._assertionFactories.Values.Where(x => x.IsListable); }
        }

        /// <summary>
        /// Gets the test assets
        /// </summary>
        /// <value>The assets.</value>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures",
            Justification = "Alias interface not beneficial")]
        public static IEnumerable<IElementFactory<ITestAsset>> Assets
        {
            get { Initialize(); return s_instance._assetFactories.Values.Where(x => x.IsListable); }
        }

        /// <summary>
        /// Gets the test steps
        /// </summary>
        /// <value>The test steps.</value>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures",
            Justification = "Alias interface not beneficial")]
        public static IEnumerable<IElementFactory<ITestStepAction>> TestSteps
        {
            get { Initialize(); return s_instance._testStepFactories.Values.Where(x => x.IsListable); }
        }

        /// <summary>
        /// Gets the test suite wizards.
        /// </summary>
        /// <value>The test suite wizards.</value>
        public static IEnumerable<ITestSuiteWizardFactory> TestSuiteWizards
        {
            get { Initialize(); return s_instance._testSuiteWizardFactories; }
        }

        /// <summary>
        /// Gets the name of the <see cref="ITestStepAction"/>.
        /// </summary>
        /// <param name="action">The test step action.</param>
        /// <returns>
        /// The name of the test step action instance or "not available" if it was not found.
        /// </returns>
        [SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters",
            Justification = "Differentiates between GetElementName methods.")]
        public static string GetElementName(ITestStepAction action)
        {
            if (action != null)
            {
                IElementFactory<ITestStepAction> instance;
                Initialize();

                if (s_instance._testStepFactories.TryGetValue(action.UniqueTypeId, out instance))
                {
                    return instance.Name;
                }
            }

            // A null argument or an unregistered type id both yield the same localized fallback
            // text instead of throwing.
            return Strings.ElementManager_Not_available;
        }

        /// <summary>
        /// Gets the name of the test assertion.
        /// </summary>
        /// <param name="assertion">The assertion.</param>
        /// <returns>
        /// The name of the test assertion instance or "not available" if it was not found.
        /// </returns>
        [SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters",
            Justification = "Differentiates between GetElementName methods.")]
        public static string GetElementName(ITestAssertion assertion)
        {
            if (assertion != null)
            {
                IElementFactory<ITestAssertion> instance;
                Initialize();

                if (s_instance._assertionFactories.TryGetValue(assertion.UniqueTypeId, out instance))
                {
                    return instance.Name;
                }
            }

            return Strings.ElementManager_Not_available;
        }

        /// <summary>
        /// Gets the name of the test asset.
        /// </summary>
        /// <param name="asset">The asset.</param>
        /// <returns>
        /// The name of the test asset instance or "not available" if it was not found.
        /// </returns>
        [SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters",
            Justification = "Differentiates between GetElementName methods.")]
        public static string GetElementName(ITestAsset asset)
        {
            if (asset != null)
            {
                IElementFactory<ITestAsset> instance;
                Initialize();

                if (s_instance._assetFactories.TryGetValue(asset.UniqueTypeId, out instance))
                {
                    return instance.Name;
                }
            }

            return Strings.ElementManager_Not_available;
        }

        /// <summary>
        /// Creates the test step.
        /// </summary>
        /// <param name="uniqueTypeId">The unique type identifier.</param>
        /// <returns>
        /// An instance only if the <paramref name="uniqueTypeId"/> could be resolved.
        /// </returns>
        public static ITestStepAction CreateTestStep(Guid uniqueTypeId)
        {
            IElementFactory<ITestStepAction> instance;
            Initialize();

            // An unknown id returns null, and each call invokes the factory's create function for
            // a fresh instance.
            return s_instance._testStepFactories.TryGetValue(uniqueTypeId, out instance) ? instance.Create() : null;
        }

        /// <summary>
        /// Creates the assertion.
        /// </summary>
        /// <param name="uniqueTypeId">The unique type identifier.</param>
        /// <returns>
        /// An instance only if the <paramref name="uniqueTypeId"/> could be resolved.
        /// </returns>
        public static ITestAssertion CreateAssertion(Guid uniqueTypeId)
        {
            IElementFactory<ITestAssertion> instance;
            Initialize();

            return s_instance._assertionFactories.TryGetValue(uniqueTypeId, out instance) ? instance.Create() : null;
        }

        /// <summary>
        /// Creates the asset.
        /// </summary>
        /// <param name="uniqueTypeId">The unique type identifier.</param>
        /// <returns>
        /// An instance only if the <paramref name="uniqueTypeId"/> could be resolved.
        /// </returns>
        public static ITestAsset CreateAsset(Guid uniqueTypeId)
        {
            IElementFactory<ITestAsset> instance;
            Initialize();

            return s_instance._assetFactories.TryGetValue(uniqueTypeId, out instance) ? instance.Create() : null;
        }
    }
}
