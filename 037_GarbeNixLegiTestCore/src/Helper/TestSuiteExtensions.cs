/*
 * Searches and flattens a test suite. Each helper checks the suite itself or its own assets, then
 * calls the same-named method on every test group and picks from or joins the results. The
 * enumerators are lazy, so nothing is walked until they are iterated. SynchronizeAnnotationTypes
 * changes the suite instead, merging incoming type models into its AnnotationTypes.
 */
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.HostIntegration.Models;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.LegiTest.Core.Helper
{
    using GarbeNix.Common.Helper;
    
    public static class TestSuiteExtensions
    {
        /// <summary>
        /// Returns the suite itself, then a direct asset, then the first non-null group result, or
        /// null if nothing matches. FirstOrDefault stops early, so groups after a match are never
        /// searched.
        /// </summary>
        public static ITestObject FindTestObject(this ITestSuite suite, Guid uniqueId)
        {
            if (suite == null) throw new ArgumentNullException("suite");
            
            // check current object
            if (suite.UniqueId == uniqueId)
                return suite;

            // in direct assets
            var foundObject = suite.Assets.FirstOrDefault(asset => asset.UniqueId == uniqueId)
                // inside groups
                ?? suite.TestGroups.Select(g => g.FindTestObject(uniqueId)).FirstOrDefault(found => found != null);

            return foundObject;
        }

        public static void AddAllElements(this ITestSuite suite, ICollection<ITestElement> elements)
        {
            if (suite == null) throw new ArgumentNullException("suite");

            if (elements == null) throw new ArgumentNullException("elements");

            // Only groups supply elements; nothing from the suite's own assets is added.
            suite.TestGroups.Each(x => x.AddAllElements(elements));
        }

        public static IEnumerable<ITestAssetCollection> GetAllAssetCollections(this ITestSuite suite)
        {
            // This is an iterator method, so the null check runs when enumeration starts, not when
            // the method is called.
            if (suite == null) throw new ArgumentNullException("suite");

            // The suite's own collection comes first, then the group collections in group order.
            yield return suite.Assets;

            foreach (var collection in suite.TestGroups.SelectMany(g => g.GetAllAssetCollections()))
                yield return collection;
        }

        public static IEnumerable<ITestAsset> GetAllAssets(this ITestSuite suite)
        {
            if (suite == null) throw new ArgumentNullException("suite");

            return suite.GetAllAssetCollections().SelectMany(c => c);
        }
        
        public static IEnumerable<IAnnotationTarget> GetAllAnnotationTargets(this ITestSuite suite)
        {
            if (suite == null) throw new ArgumentNullException("suite");

            return suite.TestGroups.SelectMany(g => g.GetAllAnnotationTargets());
        }

        public static IEnumerable<IQuickFix> GetAllQuickFixes(this ITestSuite suite)
        {
            if (suite == null) throw new ArgumentNullException("suite");

            // Element quick fixes come before asset quick fixes.
            foreach (var quickFix in suite.GetAllElements().SelectMany(e => e.QuickFixes))
                yield return quickFix;

            foreach (var quickFix in suite.GetAllAssets().SelectMany(a => a.QuickFixes))
                yield return quickFix;
        }

        public static void SynchronizeAnnotationTypes(this ITestSuite testSuite, 
            IEnumerable<TestAnnotationTypeModel> messageTypes)
        {
            if (testSuite == null) throw new ArgumentNullException("testSuite");
            if (messageTypes == null) throw new ArgumentNullException("messageTypes");

            // Models with a blank description or type name are skipped entirely.
            foreach (var addOrUpdateModel in messageTypes.Where(x => !String.IsNullOrWhiteSpace(x.Description) && !String.IsNullOrWhiteSpace(x.TypeName)))
            {
                // Names match case-insensitively, so a model named "Warning" updates an existing
                // "warning" entry instead of adding a duplicate, and the stored name keeps its
                // casing.
                var messageType =
                    testSuite.AnnotationTypes.FirstOrDefault(
                        x =>
                            String.Equals(x.AnnotationTypeName, addOrUpdateModel.TypeName,
                                StringComparison.OrdinalIgnoreCase));

                if (messageType == null)
                    testSuite.AnnotationTypes.Add(new Schema.AnnotationType(
                        addOrUpdateModel.TypeName, addOrUpdateModel.Description));
                else
                    messageType.AnnotationDescription = addOrUpdateModel.Description;
            }
        }
    }
}
