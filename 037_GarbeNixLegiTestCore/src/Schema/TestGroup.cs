/*
 * TestGroup is a test group: four ordered lists of step actions around a list of tests, plus
 * assets, coverage targets and annotations. Owner lists stamp ownership on items as they are
 * added, and the collection-change handlers mirror tests into ChildNodes and mark the group dirty.
 * Revalidate walks every child, collects asset usages into the caller's list, merges quick fixes
 * by fix type name and records the group's own validation result. GetPrecedingElements scans the
 * step lists in execution order to find which actions run before a given element. ToXElement and
 * FromXElement write and read the same sections under the element-name constants.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Schema
{
    public class TestGroup : TestObject, ITestGroup
    {
        /// <summary>
        /// XML element and attribute names shared by ToXElement and FromXElement, so a group that
        /// is written can be read back with the same names.
        /// </summary>
        internal const string TestGroupElementName = "TestGroup";
        internal const string ConditionFlagAttributeName = "conditionFlag";
        internal const string GroupInitializationStepsElementName = "GroupInitializationSteps";
        internal const string TestInitializationStepsElementName = "TestInitializationSteps";
        internal const string TestsElementName = "Tests";
        internal const string AssetsElementName = "Assets";
        internal const string CoverageTargetsElementName = "CoverageTargets";
        internal const string AnnotationsElementName = "Annotations";
        internal const string TestTeardownStepsElementName = "TestTeardownSteps";
        internal const string GroupTeardownStepsElementName = "GroupTeardownSteps";

        /// <summary>
        /// Default value assigned to IconGeometry in the constructor.
        /// </summary>
        internal const string DefaultIconGeometry = "M24.525049,44.043999L35.277451,44.043999 40.655001,53.355549 35.277451,62.667002 24.525049,62.667002 19.149999,53.355549z M5.3750095,33.250998L16.12875,33.250998 21.505,42.562349 16.12875,51.875 5.3750095,51.875 0,42.562349z M43.849176,33.076998L54.601828,33.076998 59.978003,42.388399 54.601828,51.701 43.849176,51.701 38.473001,42.388399z M24.525048,22.108999L35.277451,22.108999 40.654999,31.420399 35.277451,40.731998 24.525048,40.731998 19.149999,31.420399z M43.849176,10.969L54.601828,10.969 59.978003,20.2799 54.601828,29.590999 43.849176,29.590999 38.473001,20.2799z M5.3750095,10.793999L16.12875,10.793999 21.505,20.10555 16.12875,29.417 5.3750095,29.417 0,20.10555z M24.52505,0L35.277451,0 40.655001,9.3126497 35.277451,18.624 24.52505,18.624 19.149999,9.3126497z";

        /// <summary>
        /// Written only through OwningSuite, which also copies the value into Parent.
        /// </summary>
        private ITestSuite _owningSuite;
        private string _conditionFlag;
        private readonly INotifiableList<ITestStepAction> _groupInitializationSteps;
        private readonly INotifiableList<ITestStepAction> _testInitializationSteps;
        private readonly INotifiableList<ITest> _tests;
        private readonly INotifiableList<ITestStepAction> _testTeardownSteps;
        private readonly INotifiableList<ITestStepAction> _groupTeardownSteps;
        private readonly ITestAssetCollection _assets;
        /// <summary>
        /// Starts with a single AnnotationsNode, then gains and loses tests through TestsChanged;
        /// the step lists are not mirrored here.
        /// </summary>
        private readonly ObservableCollection<object> _childNodes;
        /// <summary>
        /// Rebuilt from scratch by GatherQuickFixGroups on every Revalidate.
        /// </summary>
        private readonly INotifiableList<IQuickFixGroup> _quickFixGroups;
        private readonly INotifiableList<ICoverageTarget> _coverageTargets;
        private readonly INotifiableList<IAnnotation> _annotations;

        private const string ConditionFlagPropertyName = "ConditionFlag";

        public TestGroup()
        {
            // The four step lists run ApplyOwner when an item is added and ClearOwner when it is
            // removed.
            _groupInitializationSteps = new OwnerList<ITestStepAction>(ApplyOwner, ClearOwner);
            _testInitializationSteps = new OwnerList<ITestStepAction>(ApplyOwner, ClearOwner);
            // The add callback reads Assets when it runs, not when the list is built, so _assets
            // being assigned a few lines later is fine as long as no test is added during
            // construction.
            _tests = new OwnerList<ITest>(x => { x.OwningGroup = this; x.Assets.AssetPath = Assets.AssetPath; }, x => { x.OwningGroup = null; });
            _testTeardownSteps = new OwnerList<ITestStepAction>(ApplyOwner, ClearOwner);
            _groupTeardownSteps = new OwnerList<ITestStepAction>(ApplyOwner, ClearOwner);
            _assets = new TestAssetCollection(this);
            IconGeometry = DefaultIconGeometry;
            _quickFixGroups = new NotifiableList<IQuickFixGroup>();
            _coverageTargets = new NotifiableList<ICoverageTarget>();
            _annotations = new NotifiableList<IAnnotation>();

            // Seeding the annotations node first keeps it ahead of every test node that
            // TestsChanged appends later.
            _childNodes = new ObservableCollection<object>
            {
                new AnnotationsNode(this)
            };
            // Tests get their own handler so ChildNodes follows them; the step lists use the
            // shared handler, and annotations and coverage targets use the notifying variant.
            GroupInitializationSteps.CollectionChanged += ChildCollectionChanged;
            TestInitializationSteps.CollectionChanged += ChildCollectionChanged;
            Tests.CollectionChanged += TestsChanged;
            TestTeardownSteps.CollectionChanged += ChildCollectionChanged;
            GroupTeardownSteps.CollectionChanged += ChildCollectionChanged;
            Annotations.CollectionChanged += ChildCollectionChangedWithNotification;
            CoverageTargets.CollectionChanged += ChildCollectionChangedWithNotification;
            // Asset changes only call SetDirty; nothing else is updated.
            Assets.CollectionChanged += (sender, args) => SetDirty();
        }

        /// <summary>
        /// Does nothing, so a step removed from one of the four step lists keeps the OwningGroup
        /// and OwningTest values ApplyOwner gave it.
        /// </summary>
        private static void ClearOwner(ITestStepAction element)
        {
        }

        /// <summary>
        /// Removes old items before adding new ones, so a Replace event swaps the test node. New
        /// tests are appended to the end of ChildNodes, so after an insert into the middle of Tests
        /// the two orders can differ. Both lines are null-conditional, so events without item lists
        /// (such as Reset) change nothing in ChildNodes but still call SetDirty.
        /// </summary>
        void TestsChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            e?.OldItems?.OfType<ITest>().Each(x =>
            {
                ChildNodes.Remove(x);
            });

            e?.NewItems?.OfType<ITest>().Each(x =>
            {
                ChildNodes.Add(x);
            });

            SetDirty();
        }

        /// <summary>
        /// OwningTest is cleared because a step in a group-level list belongs to the group itself,
        /// not to a test.
        /// </summary>
        private void ApplyOwner(ITestStepAction element)
        {
            element.OwningGroup = this;
            element.OwningTest = null;
        }

        /// <summary>
        /// Raises property changed only when the value actually changes; assigning the current
        /// value, including null over null, is silent.
        /// </summary>
        public string ConditionFlag
        {
            get { return _conditionFlag; }
            set
            {
                if (_conditionFlag == value)
                {
                    return;
                }
                _conditionFlag = value;
                RaisePropertyChanged(ConditionFlagPropertyName);
            }
        }

        public INotifiableList<ITestStepAction> GroupInitializationSteps
        {
            get { return _groupInitializationSteps; }
        }

        public INotifiableList<ITestStepAction> TestInitializationSteps
        {
            get { return _testInitializationSteps; }
        }

        public INotifiableList<ITest> Tests
        {
            get { return _tests; }
        }

        public INotifiableList<ITestStepAction> TestTeardownSteps
        {
            get { return _testTeardownSteps; }
        }

        public INotifiableList<ITestStepAction> GroupTeardownSteps
        {
            get { return _groupTeardownSteps; }
        }

        public ITestAssetCollection Assets
        {
            get { return _assets; }
        }

        public ObservableCollection<object> ChildNodes
        {
            get { return _childNodes; }
        }

        /// <summary>
        /// Builds a new list on every call, so callers may modify the result without affecting the
        /// group.
        /// </summary>
        public IEnumerable<ITestElement> GetAllElements()
        {
            var allElements = new List<ITestElement>();

            TestGroupExtensions.AddAllElements(this, allElements);

            return allElements;
        }

        /// <summary>
        /// Validates the group and all child elements
        /// </summary>
        /// <param name="assetUsages">The asset usages.</param>
        /// <param name="parameterProvider">The parameter provider.</param>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Not complex.")]
        public void Revalidate(IList<IAssetUsage> assetUsages, IParameterProvider parameterProvider)
        {
            // Children are revalidated before the IsValid checks further down, so those checks
            // read fresh results. assetUsages is only appended to, never cleared, and the same
            // list is passed into every test, so it collects usages for the whole group.
            Assets.Each(x => x.Revalidate(parameterProvider));
            Tests.Each(x => x.Revalidate(assetUsages, parameterProvider));
            GroupInitializationSteps.Each(x => ValidateElement(assetUsages, x, parameterProvider));
            TestInitializationSteps.Each(x => ValidateElement(assetUsages, x, parameterProvider));
            TestTeardownSteps.Each(x => ValidateElement(assetUsages, x, parameterProvider));
            GroupTeardownSteps.Each(x => ValidateElement(assetUsages, x, parameterProvider));

            // Must run after the child validation above, because quick fixes are read from the
            // children's freshly computed QuickFixes.
            GatherQuickFixGroups();

            // Short-circuits at the first collection that holds an invalid item. An empty group
            // counts as valid here.
            var isValid = Assets.All(x => x.IsValid) &&
                        Tests.All(x => x.IsValid) &&
                        GroupInitializationSteps.All(x => x.IsValid) &&
                        TestInitializationSteps.All(x => x.IsValid) &&
                        TestTeardownSteps.All(x => x.IsValid) &&
                        GroupTeardownSteps.All(x => x.IsValid);

            var groupNameIsValid = NameCleaner.IsCleanName(Name);
            // If both the name and the children fail, the result carries two error messages.
            SetValidationResult(ValidationResultFactory.Create(errors =>
            {
                if (!groupNameIsValid)
                {
                    errors.Add(String.Format(CultureInfo.CurrentCulture, "Group name '{0}' is not valid", Name));
                }
                if (!isValid)
                {
                    errors.Add("Some child elements are not valid");
                }
            }));
        }

        /// <summary>
        /// Fixes are bucketed by FixTypeName across group initialization steps, test initialization
        /// steps, tests, test teardown steps, group teardown steps and assets. For example, two
        /// steps each with one "X" fix plus a test whose "X" group holds three fixes yield one "X"
        /// group of five.
        /// </summary>
        private void GatherQuickFixGroups()
        {
            QuickFixGroups.Clear();
            var quickFixes = new Dictionary<string, IList<IQuickFix>>();

            GroupInitializationSteps.SelectMany(x => x.QuickFixes).Each(x => AddToQuickFixDictionary(quickFixes, x));
            TestInitializationSteps.SelectMany(x => x.QuickFixes).Each(x => AddToQuickFixDictionary(quickFixes, x));
            GatherQuickFixesFromTests(quickFixes);

            TestTeardownSteps.SelectMany(x => x.QuickFixes).Each(x => AddToQuickFixDictionary(quickFixes, x));
            GroupTeardownSteps.SelectMany(x => x.QuickFixes).Each(x => AddToQuickFixDictionary(quickFixes, x));

            Assets.SelectMany(x => x.QuickFixes).Each(x => AddToQuickFixDictionary(quickFixes, x));

            quickFixes.Keys.Each(x => QuickFixGroups.Add(new QuickFixGroup(x, quickFixes[x])));
        }

        /// <summary>
        /// Tests already hold grouped fixes, so their groups are merged by name instead of added
        /// one fix at a time. A new key gets a copied list, so later appends never reach the test's
        /// own group.
        /// </summary>
        private void GatherQuickFixesFromTests(IDictionary<string, IList<IQuickFix>> quickFixes)
        {
            Tests.Select(x => x.QuickFixGroups).Each(x =>
            {
                foreach (var quickFixGroup in x)
                {
                    if (quickFixes.ContainsKey(quickFixGroup.FixTypeName))
                    {
                        quickFixGroup.QuickFixes.Each(quickFixes[quickFixGroup.FixTypeName].Add);
                    }
                    else
                    {
                        quickFixes.Add(quickFixGroup.FixTypeName, new List<IQuickFix>(quickFixGroup.QuickFixes));
                    }
                }
            });
        }

        /// <summary>
        /// Appends to the bucket for the fix's type name, creating a one-item bucket the first time
        /// that name appears.
        /// </summary>
        private static void AddToQuickFixDictionary(IDictionary<string, IList<IQuickFix>> dictionary, IQuickFix fix)
        {
            if (dictionary.ContainsKey(fix.FixTypeName))
            {
                dictionary[fix.FixTypeName].Add(fix);
            }
            else
            {
                dictionary.Add(fix.FixTypeName, new List<IQuickFix> { fix });
            }
        }

        /// <summary>
        /// Adds one AssetUsage per id returned by GetUsedAssetUniqueIds, so an id returned twice is
        /// recorded twice. IsParameterized is looked up by the element's UniqueId.
        /// </summary>
        private static void ValidateElement(ICollection<IAssetUsage> assetUsages, ITestElement element, IParameterProvider parameterProvider)
        {
            element.ValidateEnteredParameters(parameterProvider);

            element.GetUsedAssetUniqueIds().Each(guid => assetUsages.Add(new AssetUsage(element, guid)));
            element.IsParameterized = parameterProvider.IsParameterized(element.UniqueId);
        }

        /// <summary>
        /// The setter has no change check; every assignment also sets Parent.
        /// </summary>
        public ITestSuite OwningSuite
        {
            get { return _owningSuite; }
            set
            {
                _owningSuite = value;
                Parent = value;
            }
        }


        public INotifiableList<IQuickFixGroup> QuickFixGroups
        {
            get { return _quickFixGroups; }
        }

        /// <summary>
        /// Only actions that run before the element contribute generated resources.
        /// </summary>
        public IEnumerable<ITestResource> GetAvailableTestResources(ITestElement element)
        {
            return GetPrecedingActions(element).SelectMany(x => x.GeneratedTestResources);
        }

        private IEnumerable<ITestStepAction> GetPrecedingActions(ITestElement element)
        {
            return GetPrecedingElements(element).OfType<ITestStepAction>();
        }

        /// <summary>
        /// Walks the lists in execution order. Every list that does not contain the element
        /// contributes all of its steps, and the list that does contain it contributes only the
        /// steps before it, which ends the search. For example, with 3 group initialization steps
        /// and the element at index 2 in TestInitializationSteps, the result holds 3 + 2 = 5
        /// actions. If the element is a test or is in none of the four lists, the result holds
        /// every step of all four lists.
        /// </summary>
        public IEnumerable<ITestElement> GetPrecedingElements(ITestElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            var actionList = new List<ITestStepAction>();

            if (GetPreceedingActionsFromGroup(element, GroupInitializationSteps, actionList))
            {
                return actionList;
            }

            if (GetPreceedingActionsFromGroup(element, TestInitializationSteps, actionList))
            {
                return actionList;
            }

            if (GetPreceedingActionsFromGroup(element, TestTeardownSteps, actionList))
            {
                return actionList;
            }

            GetPreceedingActionsFromGroup(element, GroupTeardownSteps, actionList);

            return actionList;
        }

        /// <summary>
        /// Returns true when the element was found, which tells the caller to stop. Otherwise the
        /// whole list is added so the search can move on to the next one.
        /// </summary>
        private static bool GetPreceedingActionsFromGroup(ITestElement element, IList<ITestStepAction> steps, List<ITestStepAction> actionList)
        {
            // Compares references, so only the very same instance matches; an equal copy does not.
            int indexIfFound = steps.IndexOf(x => x == element);
            if (indexIfFound >= 0)
            {
                actionList.AddRange(steps.Take(indexIfFound));
                return true;
            }
            actionList.AddRange(steps);
            return false;
        }

        /// <summary>
        /// Assets is cast so the element-name overload from the serialization library is used.
        /// </summary>
        public XElement ToXElement()
        {
            var result = new XElement(TestGroupElementName,
                CoverageTargets.ToXElement(CoverageTargetsElementName),
                Annotations.ToXElement(AnnotationsElementName),
                ((GarbeNix.Common.Serialization.IXElementSerializable)Assets).ToXElement(AssetsElementName),
                ConditionFlag.ToXAttribute(ConditionFlagAttributeName),
                GroupInitializationSteps.ToXElement(GroupInitializationStepsElementName),
                TestInitializationSteps.ToXElement(TestInitializationStepsElementName),
                Tests.ToXElement(TestsElementName),
                TestTeardownSteps.ToXElement(TestTeardownStepsElementName),
                GroupTeardownSteps.ToXElement(GroupTeardownStepsElementName));

            // Adds the members handled by the base class to the same element.
            AddToXElement(result);

            return result;
        }

        public void FromXElement(XElement element)
        {
            // The base members are read first, before the group-specific sections below.
            ReadFromXElement(element);

            element.StoreChildAttribute(ConditionFlagAttributeName, value => ConditionFlag = value);

            // Step elements are created by InstantiableComponentFactory for each XML element,
            // while tests are always created as plain Test instances. Adding them through the
            // owner lists stamps ownership just as adding them in code does.
            element.DeserializeChildElements(CoverageTargetsElementName, CoverageTargets, x => new CoverageTarget());
            element.DeserializeChildElements(AnnotationsElementName, Annotations, x => new Annotation());
            element.DeserializeChildElement(AssetsElementName, Assets);
            element.DeserializeChildElements(GroupInitializationStepsElementName, GroupInitializationSteps, InstantiableComponentFactory.CreateTestStepFor);
            element.DeserializeChildElements(TestInitializationStepsElementName, TestInitializationSteps, InstantiableComponentFactory.CreateTestStepFor);
            element.DeserializeChildElements(TestsElementName, Tests, x => new Test());
            element.DeserializeChildElements(TestTeardownStepsElementName, TestTeardownSteps, InstantiableComponentFactory.CreateTestStepFor);
            element.DeserializeChildElements(GroupTeardownStepsElementName, GroupTeardownSteps, InstantiableComponentFactory.CreateTestStepFor);
        }

        /// <summary>
        /// Both overrides are sealed, so subclasses cannot change how a group identifies itself.
        /// </summary>
        public sealed override TestObjectType TestObjectType
        {
            get { return TestObjectType.TestGroup; }
        }

        public sealed override string ComponentTypeName
        {
            get { return Strings.TestGroup_ComponentTypeName_Test_group; }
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
