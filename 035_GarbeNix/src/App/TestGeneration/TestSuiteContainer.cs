using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.LegiTest.CodeGeneration;
using GarbeNix.LegiTest.CodeGeneration.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;

namespace App.TestGeneration
{
    /// <summary>
    /// The generation representation of a test suite: one namespace holding a test class per group, and the
    /// assets the generated code reads from the resources.
    /// </summary>
    internal class TestSuiteContainer : ITestSuiteContainer
    {
        private readonly INameSet _testGroupNames;
        private readonly List<TestGroupContainer> _testGroups = new List<TestGroupContainer>();
        private readonly List<ITestAsset> _assets = new List<ITestAsset>();

        public TestSuiteContainer(ITestSuite suite, INameSet testGroupNames, IGenerationTarget generationTarget, string destinationNamespace)
        {
            if (suite == null) throw new ArgumentNullException("suite");
            if (testGroupNames == null) throw new ArgumentNullException("testGroupNames");
            if (generationTarget == null) throw new ArgumentNullException("generationTarget");

            Suite = suite;
            GenerationTarget = generationTarget;
            _testGroupNames = testGroupNames;
            Namespace = new CodeNamespace(destinationNamespace);
        }

        public ITestSuite Suite { get; private set; }

        public IGenerationTarget GenerationTarget { get; private set; }

        /// <summary>The namespace the group classes are emitted into.</summary>
        public CodeNamespace Namespace { get; private set; }

        /// <summary>The assets registered for writing to the resources, in registration order.</summary>
        public IEnumerable<ITestAsset> Assets => _assets;

        public IEnumerable<TestGroupContainer> TestGroups => _testGroups;

        public void AddAsset(ITestAsset asset)
        {
            if (asset == null) throw new ArgumentNullException("asset");
            if (_assets.All(x => x.UniqueId != asset.UniqueId))
            {
                _assets.Add(asset);
            }
        }

        /// <summary>
        /// Finds the asset in the suite, its groups or their tests; a found asset is registered so that its
        /// content is written to the resources the generated code reads it from. Null when not found.
        /// </summary>
        public ITestAsset GetAsset(Guid uniqueId)
        {
            var asset = AllAssets().FirstOrDefault(x => x.UniqueId == uniqueId);
            if (asset != null)
            {
                AddAsset(asset);
            }
            return asset;
        }

        private IEnumerable<ITestAsset> AllAssets()
        {
            foreach (var asset in Suite.Assets)
            {
                yield return asset;
            }
            foreach (var group in Suite.TestGroups)
            {
                foreach (var asset in group.Assets)
                {
                    yield return asset;
                }
                foreach (var asset in group.Tests.SelectMany(x => x.Assets))
                {
                    yield return asset;
                }
            }
        }

        public ITestGroupContainer CreateTestGroupContainer(ITestGroup testGroup)
        {
            var container = new TestGroupContainer(testGroup, _testGroupNames, GenerationTarget);
            _testGroups.Add(container);
            Namespace.Types.Add(container.ImplementingType);
            return container;
        }

        public void PrepareForEmit()
        {
            foreach (var group in _testGroups)
            {
                group.PrepareForEmit(this);
            }
        }

        /// <summary>Adds the assembly that implements the type to the target's references.</summary>
        public void AddAssemblyReferenceFor(Type type)
        {
            if (type == null) throw new ArgumentNullException("type");
            GenerationTarget.ReferencedAssemblies.Add(new ReferencedAssembly(type.Assembly));
        }
    }
}
