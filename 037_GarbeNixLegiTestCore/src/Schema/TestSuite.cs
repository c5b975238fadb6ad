/*
 * Models the root of a test object model: a suite that owns test groups, assets, annotation types,
 * custom keys and a parameter set, and tracks whether it has been modified. Asset changes call
 * SetDirty, and the OnRootSetDirty override sets IsDirty and runs Revalidate unless a load is in
 * progress. Revalidate walks every group and asset, builds the asset usage report and quick fix
 * groups, and records one validation result for the suite. ToXElement and FromXElement write and
 * read the suite as XML, and FromXElement raises a loading flag so that the setters it triggers do
 * not revalidate a half-built suite. The server URL and publish flag are kept both in fields and
 * as named entries in the parameter set, and each side is copied to the other.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Xml.Linq;
using ActiproSoftware.Windows.Extensions;
using App.Validation;
using GarbeNix.Common;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Schema;

namespace GarbeNix.LegiTest.Core.Schema
{
    /// <summary>
    ///  Represents a test suite, including all test groups, keys, asset definitions, etc.
    /// </summary>
    /// <remarks>
    /// This class is somewhat complex because it is the root of the LegiTest object model.
    /// </remarks>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Is complex because it is the test root.")]
    public class TestSuite : TestObject , ITestSuite
    {
        /// <summary>
        /// XML element and attribute names shared by ToXElement, FromXElement and the deserialize
        /// helpers, so renaming one changes the format that is written and read.
        /// </summary>
        internal const string SuiteElementName = "TestSuite";
        internal const string CustomKeysElementName = "CustomKeys";
        internal const string CustomKeyElementName = "CustomKey";
        internal const string KeyAttributeName = "key";
        internal const string ValueAttributeName = "value";
        internal const string TargetFrameworkAttributeName = "targetFramework";
        internal const string AssetsElementName = "Assets";
        internal const string TestGroupsElementName = "TestGroups";
        internal const string AnnotationTypesElementName = "AnnotationTypes";
        internal const string ServerUrlAttributeName = "serverUrl";
        internal const string RevisionAttributeName = "revision";
        internal const string PushRevisionAttributeName = "pushRevisionToAssembly";
        internal const string LastAssetContentPathAttributeName = "lastAssetContentPath";
        internal const string PublishToServerAttributeName = "publishToServer";
        internal const string FailOnServerPublishFailureAttributeName = "failOnServerPublishFailure";
        /// <summary>
        /// Path geometry that the constructor assigns to IconGeometry as the suite's default icon.
        /// </summary>
        internal const string DefaultIconGeometry = "M24.525049,44.043999L35.277451,44.043999 40.655001,53.355549 35.277451,62.667002 24.52504" +
            "9,62.667002 19.149999,53.355549z M5.3750095,33.250998L16.12875,33.250998 21.505,42" +
            ".562349 16.12875,51.875 5.3750095,51.875 0,42.562349z M43.849176,33.076998L54.6018" +
            "28,33.076998 59.978003,42.388399 54.601828,51.701 43.849176,51.701 38.473001,42.3" +
            "88399z M24.525048,22.108999L35.277451,22.108999 40.654999,31.420399 35.277451,40" +
            ".731998 24.525048,40.731998 19.149999,31.420399z M43.849176,10.969L54.601828,10.9" +
            "69 59.978003,20.2799 54.601828,29.590999 43.849176,29.590999 38.473001,20.2799z M" +
            "5.3750095,10.793999L16.12875,10.793999 21.505,20.10555 16.12875,29.417 5.3750095," +
            "29.417 0,20.10555z M24.52505,0L35.277451,0 40.655001,9.3126497 35.277451,18.624" +
            " 24.52505,18.624 19.149999,9.3126497z";

        /// <summary>
        /// Property names passed to RaisePropertyChanged. Each matches the property whose change it
        /// announces.
        /// </summary>
        private const string TargetFrameworkTypePropertyName = "TargetFrameworkType";
        private const string IsDirtyPropertyName = "IsDirty";                             
        private const string PublishToServerPropertyName = "PublishToServer";
        private const string FailOnServerPublishFailurePropertyName = "FailOnServerPublishFailure";
        private const string ServerUrlPropertyName = "ServerUrl";
        private const string RevisionPropertyName = "Revision";
        private const string PushRevisionToAssemblyPropertyName = "PushRevisionToAssembly";
        private readonly INotifiableList<IAnnotationType> _annotationTypes;
        private readonly INotifiableList<ITestSuiteCustomKey> _customKeys;
        /// <summary>
        /// True only while FromXElement runs. Both OnRootSetDirty and Revalidate check it so that
        /// no validation happens during a load.
        /// </summary>
        private bool _isLoading;

        private bool _isDirty;
        /// <summary>
        /// Raised after the PropertyChanged notification, and only when IsDirty actually changes
        /// value.
        /// </summary>
        public event EventHandler<EventArgs> IsDirtyChanged; 
        /// <summary>
        /// Sets a value indicating whether the test suite has been modified.
        /// </summary>
        /// <remarks>
        /// This property is exposed for use by tooling layers above LegiTest.Core. LegiTest.Core makes assumptions that target this property when its
        /// state is changed.
        /// </remarks>
        public bool IsDirty
        {
            get { return _isDirty; }
            set
            {
                // Equality guard: assigning the current value raises neither PropertyChanged nor
                // IsDirtyChanged.
                if (_isDirty == value)
                    return;

                _isDirty = value;
                RaisePropertyChanged(IsDirtyPropertyName);
                IsDirtyChanged.Raise(this);
            }
        }

        /// <summary>
        /// Marks the suite dirty even during a load, so only the revalidation is deferred. A suite
        /// can therefore still report IsDirty after FromXElement completes.
        /// </summary>
        protected override void OnRootSetDirty()
        {
            IsDirty = true;
            if (! _isLoading)
            {
                Revalidate();
            }
        }

        private readonly ITestAssetCollection _assets;
        private readonly INotifiableList<ITestGroup> _groups;
        private readonly INotifiableList<IQuickFixGroup> _quickFixGroups;
        /// <summary>
        /// Cached provider and the UTC time it was built. CreateParameterProvider reuses it for up
        /// to five seconds, and ParameterSetChanged clears it.
        /// </summary>
        private ParameterProvider _parameterProvider;
        private DateTime? _parameterProviderLoadTime;

        /// <summary>
        /// Creates a new Test Suite.
        /// </summary>
        /// <exception cref="LicenseException">Thrown if there is no license available.</exception>
        public TestSuite()
        {
            // The license check runs before any state is built, so a failed check throws and
            // leaves no partly built instance.
            if (!ClientLicenseManager.IsAnyApplicationCodeLicensed(true, "LT"))
                throw new LicenseException("Valid license not found");

            // On add, a group gets this suite as its owner and its asset collection takes the
            // suite's asset path. On removal, its owner is cleared.
            var groupList = new OwnerList<ITestGroup>(
                x =>
                {
                    x.OwningSuite = this;
                    x.Assets.AssetPath = Assets.AssetPath;
                },
                x => x.OwningSuite = null);
            groupList.ElementNameChanged += OnGroupNameChanged;
            _groups = groupList;
            _assets = new TestAssetCollection(this);
            _customKeys = new NotifiableList<ITestSuiteCustomKey>();
            _parameterSet = new TestSuiteParameterSet();
            _quickFixGroups = new NotifiableList<IQuickFixGroup>();

            // Seeded with the standard annotation types. FromXElement replaces them only when the
            // XML lists at least one type.
            _annotationTypes = new NotifiableList<IAnnotationType>(AnnotationType.StandardAnnotationTypes);
            // Test groups use ChildCollectionChanged, annotation types and custom keys use the
            // WithNotification variant, and asset changes simply call SetDirty.
            TestGroups.CollectionChanged += ChildCollectionChanged;
            AnnotationTypes.CollectionChanged += ChildCollectionChangedWithNotification;
            CustomKeys.CollectionChanged += ChildCollectionChangedWithNotification;
            Assets.CollectionChanged += (sender, args) => SetDirty();

            // New suites target NUnit until TargetFrameworkType is set or loaded.
            _targetFrameworkType = TestFrameworkType.NUnit;

            IconGeometry = DefaultIconGeometry;

            // We must have 2 WayDatabinding before we can hook up the parameters.
            Parameters.ParameterSetChanged += ParameterSetChanged;
        }

        /// <summary>
        /// Copies the server URL and publish flag out of the parameter set into their fields,
        /// raising PropertyChanged only for a value that differs. A missing URL parameter yields an
        /// empty string, and a missing publish parameter yields false.
        /// </summary>
        private void ParameterSetChanged(object sender, EventArgs args)
        {
            var serverUrl = Parameters.GetTypedParameter<string>("LegiTestServerUrl", string.Empty);

            if (serverUrl != _serverUrl)
            {
                _serverUrl = serverUrl;
                RaisePropertyChanged(ServerUrlPropertyName);
            }

            var publishResults = Parameters.GetTypedParameter<bool>("PublishResultsToLegiTestServer", false);

            if (publishResults != _publishToServer)
            {
                _publishToServer = publishResults;
                RaisePropertyChanged(PublishToServerPropertyName);
            }

            // Dropping the cached provider makes the next CreateParameterProvider call rebuild it
            // from the changed parameters instead of reusing it for up to five seconds.
            _parameterProvider = null;
            SetDirty();
        }

        /// <summary>
        /// Forwards a rename of any owned group to subscribers of GroupNameChanged, reusing the
        /// event args the group list supplied.
        /// </summary>
        private void OnGroupNameChanged(object sender, ElementNameChangedEventArgs<ITestGroup> e)
        {
            GroupNameChanged.Raise(this, e);
        }

        /// <summary>
        /// Contains annotation types defined for the test suite.
        /// </summary>
        public INotifiableList<IAnnotationType> AnnotationTypes
        {
            get
            {
                return _annotationTypes;
            }
        }

        /// <summary>
        /// Contains custom keys defined for the test suite.
        /// </summary>
        public INotifiableList<ITestSuiteCustomKey> CustomKeys
        {
            get
            {
                return _customKeys;
            }
        }

        public sealed override TestObjectType TestObjectType
        {
            get
            {
                return TestObjectType.TestSuite;
            }
        }

        private TestFrameworkType _targetFrameworkType;

        public event EventHandler<ElementNameChangedEventArgs<ITestGroup>> GroupNameChanged;

        /// <summary>
        /// Gets or sets the target framework to target for code generation.
        /// </summary>
        /// <value>
        /// One of the <see cref="TestFrameworkType" /> values.
        /// </value>
        public TestFrameworkType TargetFrameworkType
        {
            get { return _targetFrameworkType; }
            // The suite is marked dirty before the change is announced, so a handler of
            // PropertyChanged already sees IsDirty set.
            set
            {
                if (_targetFrameworkType == value)
                {
                    return;
                }
                _targetFrameworkType = value;
                SetDirty();
                RaisePropertyChanged(TargetFrameworkTypePropertyName);
            }  
        }

        /// <summary>
        /// Gets a collection that defines local assets.
        /// </summary>
        public ITestAssetCollection Assets
        {
            get { return _assets; }
        }

        /// <summary>
        /// Returns a new list on each call, filled by the AddAllElements extension starting from
        /// this suite.
        /// </summary>
        public IEnumerable<ITestElement> GetAllElements()
        {
            var ret = new List<ITestElement>();
            this.AddAllElements(ret);
            return ret;
        }

        public INotifiableList<ITestGroup> TestGroups
        {
            get { return _groups; }
        }

        private bool _publishToServer;

        /// <summary>
        /// Determines whether results will be published to the LegiTest server.
        /// </summary>
        public bool PublishToServer
        {
            get
            {
                return _publishToServer;
            }

            // The new value is also written to the parameter set under its publish parameter name,
            // so the flag survives through the parameters as well as the field.
            set
            {
                if (_publishToServer == value)
                    return;

                _publishToServer = value;
                Parameters.AddOrUpdateParameter("PublishResultsToLegiTestServer", PublishToServer);
                RaisePropertyChanged(PublishToServerPropertyName);
            }
        }

        private bool _failOnServerPublishFailure;

        /// <summary>
        /// Determines whether failure to upload the test results will cause a test suite failure.
        /// </summary>
        public bool FailOnServerPublishFailure
        {
            get
            {
                return _failOnServerPublishFailure;
            }

            // Held only in its field and written as an XML attribute. Unlike PublishToServer, it
            // is not mirrored into the parameter set.
            set
            {
                if (_failOnServerPublishFailure == value)
                    return;

                _failOnServerPublishFailure = value;
                RaisePropertyChanged(FailOnServerPublishFailurePropertyName);
            }
        }

        private string _serverUrl;

        /// <summary>
        /// Determines the URL used where test results will be submitted.
        /// </summary>
        public string ServerUrl
        {
            get
            {
                return _serverUrl;
            }

            // Like PublishToServer, the URL is written through to the parameter set after the
            // field is updated.
            set
            {
                if (_serverUrl == value)
                    return;

                _serverUrl = value;
                Parameters.AddOrUpdateParameter("LegiTestServerUrl", ServerUrl);
                RaisePropertyChanged(ServerUrlPropertyName);
            }
        }

        /// <summary>
        /// Resolves the URL through the suite's parameter provider, using the field value only when
        /// the provider has no server URL parameter.
        /// </summary>
        public string EffectiveServerUrl
        {
            get
            {
                return CreateParameterProvider().GetTypedParameter<string>("LegiTestServerUrl", _serverUrl);
            }
        }

        private int _revision;

        /// <summary>
        /// ToXElement increments this on every serialization, and FromXElement restores the saved
        /// number.
        /// </summary>
        public int Revision
        {
            get { return _revision; }
            set
            {
                if (_revision == value)
                    return;

                _revision = value;
                RaisePropertyChanged(RevisionPropertyName);
            }
        }

        private bool _pushRevisionToAssembly;

        public bool PushRevisionToAssembly
        {
            get { return _pushRevisionToAssembly; }
            set
            {
                if (_pushRevisionToAssembly == value)
                    return;

                _pushRevisionToAssembly = value;
                RaisePropertyChanged(PushRevisionToAssemblyPropertyName);
            }
        }

        /// <summary>
        /// Null until the first Revalidate that gets past its early return. Each such call replaces
        /// it with a fresh list.
        /// </summary>
        private List<IAssetUsage> _assetUsages;

        /// <summary>
        /// Revalidates the object and all child objects.
        /// </summary>
        public void Revalidate()
        {
            // Does nothing while revalidation is disabled or a load is running. Callers such as
            // AssetUsages must therefore allow the usage list to stay null.
            if (DisableRevalidation || _isLoading)
                return;

            var previousRevalidate = !DisableRevalidation;
            // Blocks re-entrant Revalidate calls that child validation might trigger, for example
            // through OnRootSetDirty, until the flag is restored at the end.
            DisableRevalidation = true;

            // One provider is shared by every group and asset validated in this pass.
            var parameterProvider = CreateParameterProvider();

            _assetUsages = new List<IAssetUsage>();
            // Each group appends the asset usages it finds to the shared list while validating.
            TestGroups.Each(x => x.Revalidate(_assetUsages, parameterProvider));

            // Groups usages by asset id. For example, usages u1 and u2 of asset A and u3 of asset
            // B give A→[u1,u2] and B→[u3].
            var assetUsages = new Dictionary<Guid, IList<IAssetUsage>>();
            foreach (var assetUsage in _assetUsages)
            {
                IList<IAssetUsage> usages;
                if (!assetUsages.TryGetValue(assetUsage.AssetUniqueId, out usages))
                {
                    usages = new List<IAssetUsage>();
                    assetUsages[assetUsage.AssetUniqueId] = usages;
                }
                usages.Add(assetUsage);
            }

            // Keys each asset collection by its owning container's id. ToDictionary throws if two
            // collections share a container id.
            var assetCollectionsByUniqueId = this.GetAllAssetCollections().ToDictionary(x => x.OwningContainer.UniqueId);

            // Each asset's quick fixes are cleared before it is revalidated, so fixes do not pile
            // up across passes. Assets with recorded usages get refactoring quick fixes and are
            // marked used, and all others are marked unused.
            this.GetAllAssets().Each(x =>
                {
                    x.QuickFixes.Clear();
                    x.Revalidate(parameterProvider);
                    IList<IAssetUsage> usages;
                    if (assetUsages.TryGetValue(x.UniqueId, out usages))
                    {
                        AssetQuickFixBuilder.GenerateQuickFixForAssetRefactoring(usages, assetCollectionsByUniqueId, x);
                        x.IsUnused = false;
                    }
                    else
                    {
                        x.IsUnused = true;
                    }
                });

            // Must run after the asset loop, because it reads the quick fixes that loop has just
            // rebuilt.
            GatherQuickFixGroups();
            Parameters.Revalidate(this);
            CustomKeys.Each(x => x.Validate());

            // The suite is valid only if its own assets, all groups, the parameter set and all
            // custom keys are valid. Otherwise it gets a single generic failure message.
            var result = this.Assets.All(x => x.IsValid) && TestGroups.All(x => x.IsValid) && Parameters.IsValid && CustomKeys.All(x => x.IsValid) ?
                ValidationResult.Valid :
                ValidationResult.Invalid("Some child elements are not valid");

            SetValidationResult(result);

            if (previousRevalidate)
                DisableRevalidation = false;
        }

        public INotifiableList<IQuickFixGroup> QuickFixGroups
        {
            get { return _quickFixGroups; }
        }

        public bool DisableRevalidation { get; set; }

        /// <summary>
        /// Rebuilds QuickFixGroups by merging fixes that share a FixTypeName across groups and the
        /// suite's own assets. For example, group one with 2 fixes of type X, group two with 1 of
        /// type X, and an asset fix of type Y give groups X with 3 fixes and Y with 1.
        /// </summary>
        private void GatherQuickFixGroups()
        {
            QuickFixGroups.Clear();
            var quickFixes = new Dictionary<string, IList<IQuickFix>>();
            foreach (var grp in TestGroups.Select(x => x.QuickFixGroups))
            {
                foreach (var g in grp)
                {
                    if (quickFixes.ContainsKey(g.FixTypeName))
                    {
                        g.QuickFixes.Each(quickFixes[g.FixTypeName].Add);
                    }
                    else
                    {
                        quickFixes.Add(g.FixTypeName, new List<IQuickFix>(g.QuickFixes));
                    }
                }
            }

            foreach (var a in this.Assets.SelectMany(x => x.QuickFixes))
            {
                if (quickFixes.ContainsKey(a.FixTypeName))
                {
                    quickFixes[a.FixTypeName].Add(a);
                }
                else
                {
                    quickFixes.Add(a.FixTypeName, new List<IQuickFix> {a});
                }
            }

            // One QuickFixGroup is created per fix type name, in the order the dictionary
            // enumerates its keys.
            quickFixes.Keys.Each(x => QuickFixGroups.Add(new QuickFixGroup(x, quickFixes[x])));
        }

        private readonly ITestSuiteParameterSet _parameterSet;

        /// <summary>
        /// Creates an <see cref="IParameterProvider"/> that provides values for various settings related to the test suite.
        /// </summary>
        /// <remarks>
        /// Multiple calls to this method may produce different <see cref="IParameterProvider"/> instances. 
        /// The integrity of the provider is guaranteed only until the suite is altered in some way.
        /// </remarks>
        /// <returns>A new <see cref="IParameterProvider"/>.</returns>
        public IParameterProvider CreateParameterProvider()
        {
            // Returns the cached provider if it was built less than five seconds ago. Otherwise it
            // builds one from the suite's id and the ITestSuite type, merges the suite parameters
            // into it, and caches it. For example, calls at 0 s and 3 s share one provider, and a
            // call at 6 s builds a new one.
            if (_parameterProvider != null)
            {
                if (_parameterProviderLoadTime != null)
                {
                    var timeSpan = DateTime.UtcNow - _parameterProviderLoadTime.Value;
                    if (timeSpan.TotalSeconds < 5)
                    {
                        // A reused provider has its resources source reset to null before it is
                        // handed out.
                        _parameterProvider.SetResourcesSource(null);
                        return _parameterProvider;
                    }
                }
            }

            var ret = new ParameterProvider(UniqueId, typeof (ITestSuite));
            ret.MergeParameterSet(Parameters);
            _parameterProvider = ret;
            _parameterProviderLoadTime = DateTime.UtcNow;
            return ret;
        }

        /// <summary>
        /// Creates an <see cref="IParameterProvider"/> that provides values for various settings related to the test.
        /// </summary>
        /// <remarks>
        /// Multiple calls to this method may produce different <see cref="IParameterProvider"/> instances.
        /// </remarks>
        /// <param name="owningTest">The test object that will source the parameter provider.</param>
        /// <returns>A new <see cref="IParameterProvider"/>.</returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Is checked")]
        public IParameterProvider CreateParameterProvider(ITest owningTest)
        {
            // Starts from the suite's provider, which may be the cached instance. Sample values
            // are applied only when the test is non-null and has an enabled data target, and
            // otherwise the suite provider is returned unchanged.
            var ret = CreateParameterProvider();

            if (owningTest?.DataTarget?.IsEnabled == true)
            {
                owningTest.DataTarget.ApplySampleValues(ret);
            }

            return ret;
        }

        public XElement ToXElement()
        {
            // The revision is incremented before writing, so the output carries the new number and
            // each call raises a Revision change.
            Revision++;

            var ret = new XElement(SuiteElementName
                , TargetFrameworkType.ToXAttribute(TargetFrameworkAttributeName)
                , ((GarbeNix.Common.Serialization.IXElementSerializable)Assets).ToXElement(AssetsElementName)
                , FailOnServerPublishFailure.ToXAttribute(FailOnServerPublishFailureAttributeName)
                , Revision.ToXAttribute(RevisionAttributeName)
                , PushRevisionToAssembly.ToXAttribute(PushRevisionAttributeName)
                , TestGroups.ToXElement(TestGroupsElementName)
                , LastAssetContentPath.ToXAttribute(LastAssetContentPathAttributeName)
                , Parameters.ToXElement()
                , AnnotationTypes.ToXElement(AnnotationTypesElementName)
            );

            // The base class's AddToXElement adds its own content to the same suite element.
            AddToXElement(ret);
            // The CustomKeys element is written only when at least one key exists. Each key
            // becomes a CustomKey element with key and value attributes.
            if (CustomKeys.Any())
            {
                var element = new XElement(CustomKeysElementName);
                CustomKeys.Select(x => new XElement(CustomKeyElementName
                    , x.Key.ToXAttribute(KeyAttributeName)
                    , x.Value.ToXAttribute(ValueAttributeName)
                    )).Each(element.Add);
                ret.Add(element);
            }
            return ret;
        }

        public void FromXElement(XElement element)
        {
            if (element == null)
                throw new ArgumentNullException(nameof(element));

            // Set before ReadFromXElement and the setters below, so that none of the changes they
            // cause trigger Revalidate.
            _isLoading = true;
            ReadFromXElement(element);

            element.ParseChildAttribute(TargetFrameworkAttributeName,
                XAttributeParsers.Enumeration<TestFrameworkType>(x => TargetFrameworkType = x));
            // Groups are created as new TestGroup instances and added to the existing list rather
            // than replacing it.
            element.DeserializeChildElements(TestGroupsElementName, TestGroups, x => new TestGroup());
            element.DeserializeChildElement(AssetsElementName, Assets);
            var annotationTypes = new List<IAnnotationType>();
            element.DeserializeChildElements(AnnotationTypesElementName, annotationTypes, x => new AnnotationType());
            // An XML file without annotation types keeps the standard set seeded by the
            // constructor.
            if (annotationTypes.Any())
            {
                AnnotationTypes.Clear();
                AnnotationTypes.AddRange(annotationTypes);
            }
            
            element.ParseChildAttribute(FailOnServerPublishFailureAttributeName,
                XAttributeParsers.Boolean(x => FailOnServerPublishFailure = x));
            element.ParseChildAttribute(RevisionAttributeName,
                XAttributeParsers.Int32(x => Revision = x));
            element.ParseChildAttribute(PushRevisionAttributeName,
                XAttributeParsers.Boolean(x => PushRevisionToAssembly = x));
            element.StoreChildAttribute(LastAssetContentPathAttributeName,
                x => LastAssetContentPath = x);

            // Parameters must be loaded before DeserializePublishAttributes, whose fallback branch
            // reads the server URL and publish flag from them.
            DeserializeKeys(element);
            DeserializeParameters(element);
            DeserializePublishAttributes(element);

            // Collects annotations on groups, on their tests, and on any group element that is an
            // annotation target. The same annotation can appear more than once, and resolution
            // needs AnnotationTypes to be loaded first.
            var annotatedObjects =
                TestGroups.SelectMany(x => x.Annotations)
                    .Concat(TestGroups.SelectMany(x => x.Tests).SelectMany(x => x.Annotations))
                    .Concat(TestGroups.SelectMany(x => x.GetAllElements()).OfType<IAnnotationTarget>().SelectMany(x => x.Annotations));

            annotatedObjects.OfType<Annotation>().Each(x => x.ResolveAnnotationType(AnnotationTypes));
            // These are raised explicitly because DeserializePublishAttributes writes the fields
            // directly and bypasses the setters' notifications.
            RaisePropertyChanged(ServerUrlPropertyName);
            RaisePropertyChanged(PublishToServerPropertyName);
            _isLoading = false;
        }

        /// <summary>
        /// If the element carries a server URL attribute (matched case-insensitively), the
        /// attribute values win and are copied into the parameter set, and the publish flag is read
        /// only in this case. Otherwise both fields are taken from the parameters, defaulting to an
        /// empty string and false.
        /// </summary>
        private void DeserializePublishAttributes(XElement element)
        {
            if (
                element.Attributes()
                .Any(x => string.Equals(x.Name.LocalName, ServerUrlAttributeName, StringComparison.OrdinalIgnoreCase)))
            {
                _serverUrl = element.GetChildAttributeValue(ServerUrlAttributeName);
                Parameters.AddOrUpdateParameter("LegiTestServerUrl", ServerUrl);

                element.ParseChildAttribute(PublishToServerAttributeName,
                    XAttributeParsers.Boolean(x => _publishToServer = x));
                Parameters.AddOrUpdateParameter("PublishResultsToLegiTestServer",
                    PublishToServer);
            }
            else
            {
                _serverUrl = Parameters.GetTypedParameter<string>("LegiTestServerUrl", string.Empty);
                _publishToServer = Parameters.GetTypedParameter<bool>("PublishResultsToLegiTestServer", false);
            }
        }

        private void DeserializeParameters(XElement element)
        {
            // Only the first ParameterSet child is read, and a missing one leaves the parameters
            // unchanged.
            var paramSetElement = element.Elements(@"ParameterSet").FirstOrDefault();
            if (paramSetElement != null)
            {
                Parameters.FromXElement(paramSetElement);
            }
        }

        /// <summary>
        /// Keys are appended to the existing list without a duplicate check. Entries whose key is
        /// null or empty are skipped, while a missing value is kept as it comes back.
        /// </summary>
        private void DeserializeKeys(XElement element)
        {
            var customKeysElement = element.Elements(CustomKeysElementName).FirstOrDefault();
            if (customKeysElement != null)
            {
                foreach (var keyElement in customKeysElement.Elements(CustomKeyElementName))
                {
                    var key = keyElement.GetChildAttributeValue(KeyAttributeName);
                    var value = keyElement.GetChildAttributeValue(ValueAttributeName);

                    if (!string.IsNullOrEmpty(key))
                    {
                        CustomKeys.Add(new TestSuiteCustomKey(key, value));
                    }
                }
            }
        }

        public sealed override string ComponentTypeName
        {
            get
            {
                return Strings.TestSuite_ComponentTypeName_Test_suite;
            }
        }

        /// <summary>
        /// Gets a full report of all asset usages in the test suite.
        /// </summary>
        public IEnumerable<IAssetUsage> AssetUsages
        {
            get
            {
                // Revalidates when no usages have been computed or the suite is dirty. Revalidate
                // does not clear IsDirty, so while the suite stays dirty every read revalidates
                // again.
                if (_assetUsages == null || IsDirty)
                    Revalidate();

                // Revalidate may return early during a load or while disabled, so an empty list is
                // returned instead of null.
                return _assetUsages ?? new List<IAssetUsage>();
            }
        }

        /// <summary>
        /// Plain auto property written and read as the lastAssetContentPath attribute, with no
        /// dirty marking or change notification.
        /// </summary>
        public string LastAssetContentPath { get; set; }

        /// <summary>
        /// Specifies a set of test parameters for the <see cref="TestSuite"/>.
        /// </summary>
        public ITestSuiteParameterSet Parameters
        {
            get { return _parameterSet; }
        }
    }
}
