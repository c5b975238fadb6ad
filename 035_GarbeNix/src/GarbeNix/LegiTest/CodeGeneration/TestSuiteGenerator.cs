using System;
using System.Globalization;
using System.Linq;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;

namespace GarbeNix.LegiTest.CodeGeneration
{
    /// <summary>
    /// Generates the tests of a suite into a generation target: one test class per group, one test method per
    /// test, then the target's output (assembly, project folder or reference list).
    /// </summary>
    public static class TestSuiteGenerator
    {
        /// <summary>
        /// Builds the suite's code graph in <paramref name="target"/> under <paramref name="destinationNamespace"/>
        /// and emits it. With <paramref name="failOnInvalidTests"/> false an invalid test is still generated (it is
        /// logged as a warning); with true, generation stops before emitting when any test is invalid.
        /// </summary>
        public static void Generate(ITestSuite suite, IGenerationTarget target, string destinationNamespace, bool failOnInvalidTests)
        {
            if (suite == null) throw new ArgumentNullException(nameof(suite));
            if (target == null) throw new ArgumentNullException(nameof(target));
            if (string.IsNullOrWhiteSpace(destinationNamespace)) throw new ArgumentNullException(nameof(destinationNamespace));

            if (failOnInvalidTests)
            {
                var invalid = suite.TestGroups.SelectMany(g => g.Tests).FirstOrDefault(t => !t.IsValid);
                if (invalid != null)
                {
                    throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, "Test '{0}' is not valid: {1}", invalid.Name, string.Join("; ", invalid.ValidationErrors)));
                }
            }

            var suiteContainer = target.CreateTestSuiteContainer(suite, destinationNamespace);
            foreach (var group in suite.TestGroups)
            {
                var groupContainer = suiteContainer.CreateTestGroupContainer(group);
                foreach (var test in group.Tests)
                {
                    groupContainer.CreateTestContainer(test);
                }
            }

            target.Emit();
        }
    }
}
