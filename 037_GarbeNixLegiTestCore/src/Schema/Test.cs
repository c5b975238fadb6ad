/*
 * Models one test as an XML-serializable object. It holds ordered lists of initialization steps,
 * execution tracks, assertions and teardown steps, plus assets, coverage targets, annotations,
 * quick-fix groups and a data-driven data target. The constructor wires the step and assertion
 * lists so each item points back to this test, and hooks collection and property events so changes
 * mark the test dirty. Revalidate checks steps, assertions and assets against a parameter
 * provider, adds asset usages to the caller's list and stores a validation result. ToXElement and
 * FromXElement write and read the same element and attribute names defined by the constants below.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using App.Validation;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Schema
{
    /// <summary>
    /// The kind reported through TestObjectType and ComponentTypeName is fixed by sealed overrides,
    /// so subclasses cannot change it.
    /// </summary>
    public class Test : TestObject, ITest
    {
        internal const string TestElementName = "Test";
        internal const string ConditionFlagAttributeName = "conditionFlag";
        internal const string InitializationStepsElementName = "InitializationSteps";
        internal const string ExecutionTracksElementName = "ExecutionTracks";
        internal const string AssetsElementName = "Assets";
        internal const string CoverageTargetsElementName = "CoverageTargets";
        internal const string AnnotationsElementName = "Annotations";
        internal const string AssertionsElementName = "Assertions";
        internal const string TeardownStepsElementName = "TeardownSteps";
        internal const string DataTargetElementName = "DataTarget";
        /// <summary>
        /// Used both as the XML attribute name and as the property name raised when
        /// MaxDegreeOfParallelism changes.
        /// </summary>
        internal const string MaxDegreeOfParallelismAttributeName = "MaxDegreeOfParallelism";
        internal const string ConditionFlagPropertyName = "ConditionFlag";
        /// <summary>
        /// Path data assigned to IconGeometry in the constructor.
        /// </summary>
        internal const string HexagonIconPath = "M197,0L591.001,0 788,342 591.001,684 197,684 0,342z";

        private string _conditionFlag;
        /// <summary>
        /// Kept in step with the base Parent property by the OwningGroup setter.
        /// </summary>
        private ITestGroup _owningGroup;
        private int _maxDegreeOfParallelism;

        /// <summary>
        /// Held as the concrete type so serialization can call it directly, while DataTarget
        /// exposes only the interface.
        /// </summary>
        private readonly DataDrivenDataTarget _dataTarget;
        private readonly INotifiableList<ITestStepAction> _initializationSteps;
        private readonly INotifiableList<ITestExecutionTrack> _executionTracks;
        private readonly INotifiableList<ITestAssertion> _assertions;
        private readonly INotifiableList<ITestStepAction> _teardownSteps;
        private readonly ITestAssetCollection _testAssets;
        private readonly ObservableCollection<TestSuiteSupplementalNode> _childNodes;
        private readonly INotifiableList<IQuickFixGroup> _quickFixGroups;
        private readonly INotifiableList<ICoverageTarget> _coverageTargets;
        private readonly INotifiableList<IAnnotation> _annotations;

        public Test()
        {
            // The first delegate sets OwningTest to this test and clears OwningGroup on each item
            // it is given, so a step here belongs to the test rather than to a group. The second
            // delegate does nothing.
            _initializationSteps = new OwnerList<ITestStepAction>(x =>
            {
                x.OwningTest = this;
                x.OwningGroup = null;
            }, x => { });

            // Tracks and assertions only get OwningTest set. They have no OwningGroup to clear.
            _executionTracks = new OwnerList<ITestExecutionTrack>(x => x.OwningTest = this, x => { });

            _assertions = new OwnerList<ITestAssertion>(x => x.OwningTest = this, x => { });

            _teardownSteps = new OwnerList<ITestStepAction>(x =>
            {
                x.OwningTest = this;
                x.OwningGroup = null;
            }, x => { });

            _testAssets = new TestAssetCollection(this);
            // These three are plain lists, so their items get no back-reference to the test.
            _quickFixGroups = new NotifiableList<IQuickFixGroup>();
            _coverageTargets = new NotifiableList<ICoverageTarget>();
            _annotations = new NotifiableList<IAnnotation>();

            IconGeometry = HexagonIconPath;

            // Must be built before _childNodes, because DataDrivenTestingNode receives DataTarget,
            // which would still be null before this line.
            _dataTarget = new DataDrivenDataTarget(this);
            _dataTarget.PropertyChanged += (sender, args) => SetDirty();

            _childNodes = new ObservableCollection<TestSuiteSupplementalNode>
            {
                new AnnotationsNode(this),
                new DataDrivenTestingNode(this, DataTarget)
            };

            // The step and assertion lists use ChildCollectionChanged. Annotations and coverage
            // targets use the WithNotification handler instead, and asset changes only call
            // SetDirty.
            InitializationSteps.CollectionChanged += ChildCollectionChanged;
            ExecutionTracks.CollectionChanged += ChildCollectionChanged;
            Assertions.CollectionChanged += ChildCollectionChanged;
            TeardownSteps.CollectionChanged += ChildCollectionChanged;
            Annotations.CollectionChanged += ChildCollectionChangedWithNotification;
            CoverageTargets.CollectionChanged += ChildCollectionChangedWithNotification;
            Assets.CollectionChanged += (sender, args) => SetDirty();
        }

        public string ConditionFlag
        {
            get { return _conditionFlag; }
            set
            {
                // Returning early on an equal value keeps PropertyChanged from firing when nothing
                // changed.
                if (_conditionFlag == value)
                {
                    return;
                }

                _conditionFlag = value;
                RaisePropertyChanged(ConditionFlagPropertyName);
            }
        }

        public INotifiableList<ITestStepAction> InitializationSteps
        {
            get { return _initializationSteps; }
        }

        public INotifiableList<ITestExecutionTrack> ExecutionTracks
        {
            get { return _executionTracks; }
        }

        public INotifiableList<ITestAssertion> Assertions
        {
            get { return _assertions; }
        }

        public INotifiableList<ITestStepAction> TeardownSteps
        {
            get { return _teardownSteps; }
        }

        public ITestAssetCollection Assets
        {
            get { return _testAssets; }
        }

        public ObservableCollection<TestSuiteSupplementalNode> ChildNodes
        {
            get { return _childNodes; }
        }

        /// <summary>
        /// A new list is filled by the AddAllElements helper on each call, so callers may modify
        /// the result.
        /// </summary>
        public IEnumerable<ITestElement> GetAllElements()
        {
            var allElements = new List<ITestElement>();
            this.AddAllElements(allElements);
            return allElements;
        }

        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Not complex")]
        public void Revalidate(IList<IAssetUsage> assetUsages, IParameterProvider parameterProvider)
        {
            // Sample values are applied before any child is checked.
            DataTarget?.ApplySampleValues(parameterProvider);

            // Assets are revalidated but add no asset usages. Usages come from the step and
            // assertion elements and the data target.
            Assets.Each(x => x.Revalidate(parameterProvider));
            InitializationSteps.Each(x => ValidateElement(assetUsages, x, parameterProvider));
            Assertions.Each(x => ValidateElement(assetUsages, x, parameterProvider));
            // Tracks are flattened to their steps. Only the steps are validated, not the tracks
            // themselves.
            ExecutionTracks.SelectMany(x => x.Steps).Each(x => ValidateElement(assetUsages, x, parameterProvider));
            TeardownSteps.Each(x => ValidateElement(assetUsages, x, parameterProvider));

            // An empty Guid means no grid data provider. Otherwise the test itself is recorded as
            // the user of that asset.
            if (DataTarget.GridDataProviderId != Guid.Empty)
            {
                assetUsages.Add(new AssetUsage(this, DataTarget.GridDataProviderId));
            }

            this.GatherQuickFixGroups();

            // Requires at least one execution track, so a test with no tracks is invalid even when
            // every list is empty. Coverage targets and annotations take no part.
            bool isValid = Assets.All(x => x.IsValid)
                && InitializationSteps.All(x => x.IsValid) && ExecutionTracks.Any()
                && ExecutionTracks.SelectMany(x => x.Steps).All(x => x.IsValid) && Assertions.All(x => x.IsValid)
                && TeardownSteps.All(x => x.IsValid);

            bool testNameIsValid = NameCleaner.IsCleanName(Name);

            // Both flags are computed before the delegate runs. Errors are added in a fixed order:
            // name, missing columns, stale query, then child validity. Both data-target errors can
            // appear together.
            SetValidationResult(ValidationResultFactory.Create(delegate (List<string> errors)
            {
                if (!testNameIsValid)
                {
                    errors.Add(
                        string.Format(
                            CultureInfo.CurrentCulture,
                            Properties.Strings.Test_Revalidate_Test_name___0___is_not_valid,
                            Name));
                }

                if (DataTarget.IsEnabled && DataTarget.Columns.None())
                {
                    errors.Add(Properties.Strings.Test_Revalidate_Data_driven_testing_is_enabled_but_no_column_metadata_is_available);
                }

                if (DataTarget.IsEnabled && DataTarget.RequiresUpdate)
                {
                    errors.Add(
                        Properties.Strings
                            .Test_Revalidate_Data_driven_testing_is_enabled_but_the_query_has_changed_and_needs_be_executed_to_update_metadata_);
                }

                if (!isValid)
                {
                    errors.Add(Properties.Strings.Test_Revalidate_Some_child_elements_are_not_valid);
                }
            }));
        }

        /// <summary>
        /// Validates the element's entered parameters, then adds one AssetUsage per id the element
        /// returns, with the element as user. Finally it sets IsParameterized from the provider's
        /// lookup by UniqueId.
        /// </summary>
        private static void ValidateElement(
            ICollection<IAssetUsage> assetUsages,
            ITestElement element,
            IParameterProvider parameterProvider)
        {
            element.ValidateEnteredParameters(parameterProvider);
            element.GetUsedAssetUniqueIds().Each(guid => assetUsages.Add(new AssetUsage(element, guid)));

            element.IsParameterized = parameterProvider.IsParameterized(element.UniqueId);
        }

        /// <summary>
        /// Returns resources generated by preceding step actions, followed by data-target columns
        /// when data-driven testing is enabled. For example, a column "Id" with type name
        /// "System.Int32" yields TestResource(true, "Id", "System.Int32", "Int32"). Both sequences
        /// are lazy and are evaluated when the caller enumerates the result.
        /// </summary>
        public IEnumerable<ITestResource> GetAvailableTestResources(ITestElement element)
        {
            var dataTestResources = Enumerable.Empty<TestResource>();
            if (_dataTarget.IsEnabled)
            {
                dataTestResources = _dataTarget.Columns.Select(
                    x =>
                        new TestResource(
                            true,
                            x.ColumnName,
                            x.TypeName,
                            GetFriendlyTypeName(x.TypeName)));
            }

            var previousTestStepTestResources = GetPrecedingStepActions(element).SelectMany(x => x.GeneratedTestResources);
            return previousTestStepTestResources.Concat(dataTestResources);
        }

        private static string GetFriendlyTypeName(string typeName)
        {
            // With throwOnError false, a type name that does not resolve gives null rather than an
            // exception, and that case returns the localized unavailable text.
            var type = Type.GetType(typeName, false);
            if (type == null)
            {
                return Properties.Strings.Test_GetFriendlyTypeName_Type_unavailable;
            }

            // byte[] gets its own label because Type.Name would give "Byte[]".
            if (type == typeof(byte[]))
            {
                return "Byte array";
            }

            return type.Name;
        }

        private IEnumerable<ITestStepAction> GetPrecedingStepActions(ITestElement element)
        {
            // Only step actions supply generated resources, so other preceding elements such as
            // assertions are filtered out.
            return GetPrecedingElements(element).OfType<ITestStepAction>();
        }

        public ITestGroup OwningGroup
        {
            get { return _owningGroup; }
            // Also sets the base Parent. No equality check is made and no change event is raised.
            set
            {
                _owningGroup = value;
                Parent = value;
            }
        }

        public INotifiableList<IQuickFixGroup> QuickFixGroups
        {
            get { return _quickFixGroups; }
        }

        public int MaxDegreeOfParallelism
        {
            get { return _maxDegreeOfParallelism; }
            // Any int is stored as given. The change event uses the attribute-name constant as its
            // property name.
            set
            {
                if (_maxDegreeOfParallelism == value)
                {
                    return;
                }

                _maxDegreeOfParallelism = value;
                RaisePropertyChanged(MaxDegreeOfParallelismAttributeName);
            }
        }

        public IDataDrivenDataTarget DataTarget
        {
            get { return _dataTarget; }
        }

        public IEnumerable<ITestElement> GetPrecedingElements(ITestElement element)
        {
            // Which elements count as preceding is decided by QuickFixGatherer, shared with
            // quick-fix gathering.
            return QuickFixGatherer.GetPrecedingElements(this, element);
        }

        /// <summary>
        /// Writes attributes, then coverage targets, annotations, assets, the four action lists and
        /// the data target. Quick-fix groups and child nodes are not written. Assets are cast so
        /// that the IXElementSerializable overload taking an element name is the one called.
        /// </summary>
        public XElement ToXElement()
        {
            var element = new XElement(
                TestElementName,
                ConditionFlag.ToXAttribute(ConditionFlagAttributeName),
                MaxDegreeOfParallelism.ToXAttribute(MaxDegreeOfParallelismAttributeName),

                CoverageTargets.ToXElement(CoverageTargetsElementName),

                // Annotations
                Annotations.ToXElement(AnnotationsElementName),

                // Assets
                ((GarbeNix.Common.Serialization.IXElementSerializable)Assets).ToXElement(AssetsElementName),

                // Actions
                InitializationSteps.ToXElement(InitializationStepsElementName),
                ExecutionTracks.ToXElement(ExecutionTracksElementName),
                Assertions.ToXElement(AssertionsElementName),
                TeardownSteps.ToXElement(TeardownStepsElementName),

                _dataTarget.ToXElement(DataTargetElementName));

            // Base-class content is appended after the test's own children.
            AddToXElement(element);

            return element;
        }

        /// <summary>
        /// Base data is read first. Attributes are then applied through the property setters, so
        /// change notifications fire as on a user edit.
        /// </summary>
        public void FromXElement(XElement element)
        {
            ReadFromXElement(element);

            element.StoreChildAttribute(ConditionFlagAttributeName, value => ConditionFlag = value);
            element.ParseChildAttribute(
                MaxDegreeOfParallelismAttributeName,
                XAttributeParsers.Int32(x => MaxDegreeOfParallelism = x));

            // Children are read into the existing lists, so items added to owner lists get their
            // back-references. Coverage targets and annotations are always created as their
            // concrete types, ignoring the element. Assets are read into the one existing
            // collection, and steps get their type from InstantiableComponentFactory.
            element.DeserializeChildElements(
                CoverageTargetsElementName,
                CoverageTargets,
                _ => new CoverageTarget());

            // Annotations.
            element.DeserializeChildElements(AnnotationsElementName, Annotations, _ => new Annotation());

            // Assets.
            element.DeserializeChildElement(AssetsElementName, Assets);

            // Actions.
            element.DeserializeChildElements(
                InitializationStepsElementName,
                InitializationSteps,
                InstantiableComponentFactory.CreateTestStepFor);
            // Every track is created as TestExecutionTrack.
            element.DeserializeChildElements(
                ExecutionTracksElementName,
                ExecutionTracks,
                _ => new TestExecutionTrack());
            // The factory picks the assertion type for each element.
            element.DeserializeChildElements(
                AssertionsElementName,
                Assertions,
                InstantiableComponentFactory.CreateTestAssertionFor);
            element.DeserializeChildElements(
                TeardownStepsElementName,
                TeardownSteps,
                InstantiableComponentFactory.CreateTestStepFor);

            // Read into the existing instance, so the handler wired in the constructor and the
            // reference held by DataDrivenTestingNode stay valid.
            element.DeserializeChildElement(DataTargetElementName, _dataTarget);
        }

        public sealed override TestObjectType TestObjectType
        {
            get { return TestObjectType.Test; }
        }

        public sealed override string ComponentTypeName
        {
            get { return Properties.Strings.Test_ComponentTypeName_Test; }
        }

        public INotifiableList<ICoverageTarget> CoverageTargets
        {
            get { return _coverageTargets; }
        }

        public INotifiableList<IAnnotation> Annotations
        {
            get { return _annotations; }
        }
    }
}
