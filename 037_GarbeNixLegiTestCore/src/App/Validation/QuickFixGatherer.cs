using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Core;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Elements;

namespace App.Validation
{
    /// <summary>
    /// Collects quick fixes from a test's elements and assets into one group per fix type name.
    /// </summary>
    internal static class QuickFixGatherer
    {
        public static void GatherQuickFixGroups(this ITest test)
        {
            // first clear everything out
            test.QuickFixGroups.Clear();

            // preload the dictionary with the quick fixes
            var quickFixes = new Dictionary<string, IList<IQuickFix>>();

            // let's gather the elements
            foreach (var quickFix in test.GetAllElements().SelectMany(x => x.QuickFixes))
            {
                if (quickFixes.ContainsKey(quickFix.FixTypeName))
                {
                    quickFixes[quickFix.FixTypeName].Add(quickFix);
                }
                else
                {
                    quickFixes.Add(quickFix.FixTypeName, new List<IQuickFix> {quickFix});
                }
            }

            // Asset fixes go into the same lists as element fixes, so a type name present in both
            // yields one group.
            foreach (var quickFix in test.Assets.SelectMany(x => x.QuickFixes))
            {
                if (quickFixes.ContainsKey(quickFix.FixTypeName))
                {
                    quickFixes[quickFix.FixTypeName].Add(quickFix);
                }
                else
                {
                    quickFixes.Add(quickFix.FixTypeName, new List<IQuickFix> {quickFix});
                }
            }

            // okay now let's go through them to fill them up
            quickFixes.Keys.Each(x =>
                                 test.QuickFixGroups.Add(new QuickFixGroup(x, quickFixes[x])));
        }

        /// <summary>
        ///     This method gets all the elements before the given <see cref="ITestElement" />.
        /// </summary>
        /// <param name="test">The test the element belongs to.</param>
        /// <param name="element">The element to use.</param>
        /// <returns>Returns and enumerable of <see cref="ITestElement" />.</returns>
        public static IEnumerable<ITestElement> GetPrecedingElements(ITest test, ITestElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException(nameof(element));
            }

            // get all the elements before
            var elements = new List<ITestElement>();
            // A test with no owning group starts with no inherited steps.
            if (test.OwningGroup != null)
            {
                // add all test group initialization steps
                elements.AddRange(test.OwningGroup.GroupInitializationSteps);
                elements.AddRange(test.OwningGroup.TestInitializationSteps);
            }


            // check initialization steps
            int index = test.InitializationSteps.IndexOf(x => x == element);
            // if found, get all the items before and get out
            if (index >= 0)
            {
                elements.AddRange(test.InitializationSteps.Take(index));
                return elements;
            }

            // add all initialization steps
            elements.AddRange(test.InitializationSteps);

            // check each track
            foreach (var track in test.ExecutionTracks)
            {
                // Only earlier steps of the track holding the element are added; steps from later
                // tracks are left out.
                index = track.Steps.IndexOf(x => x == element);
                if (index >= 0)
                {
                    elements.AddRange(track.Steps.Take(index));
                    return elements;
                }
            }

            // add all execution tracks
            elements.AddRange(test.ExecutionTracks.SelectMany(x => x.Steps));

            // check assertions
            index = test.Assertions.IndexOf(x => x == element);
            // When the element is itself an assertion, only the assertions before it are added;
            // otherwise all assertions are added.
            if (index >= 0)
            {
                elements.AddRange(test.Assertions.Take(index));
                return elements;
            }

            // add all assertions
            elements.AddRange(test.Assertions);

            // check teardown steps
            index = test.TeardownSteps.IndexOf(x => x == element);
            // An element found nowhere gets every step and assertion plus all teardown steps.
            elements.AddRange(index >= 0 ? test.TeardownSteps.Take(index) : test.TeardownSteps);
            return elements;
        }
    }
}
