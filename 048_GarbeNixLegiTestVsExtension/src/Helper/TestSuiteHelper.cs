using System;
using System.Collections.Generic;

using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.VsExtension.Helper
{
    /// <summary>
    /// Provides several utility methods for action actions on a test suite, when using the modify from wizard feature.
    /// </summary>
    internal static class TestSuiteHelper
    {
        /// <summary>
        /// Saves the test suite contents to a file, then synchronizes all child asset element contents to the containing/referenced
        /// file, if one exists, and if the test suite is within a project.
        /// </summary>
        /// <param name="testSuite">The test suite.</param>
        /// <param name="filename">The filename.</param>
        public static void SaveTestSuite(ITestSuite testSuite, string filename)
        {
            if (testSuite == null)
            {
                throw new ArgumentNullException("testSuite");
            }

            if (string.IsNullOrWhiteSpace(filename))
            {
                throw new ArgumentNullException("filename");
            }

            IList<string> assetContentFiles;
            TestSuiteSerializer.Serialize(testSuite, filename, out assetContentFiles);
            // A null asset list from the serializer is treated as empty, so there are simply no
            // files to add.
            if (assetContentFiles == null)
            {
                assetContentFiles = new List<string>();
            }
            AddAssetFilesToProject(testSuite, filename, assetContentFiles);
        }

        /// <summary>
        /// Adds asset files under a "&lt;suite name&gt;_Assets" folder; a file not located in any
        /// project is left out without error.
        /// </summary>
        public static void AddAssetFilesToProject(ITestSuite testSuite, string filename, ICollection<string> assetContentFiles)
        {
            // Unsafe file name characters in the suite name are replaced with '_' before it is
            // used as the folder name.
            string assetDirectory = string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}_Assets",
                testSuite.Name.GetSafeFileName('_'));
            var hierarchy = VsHierarchyHelper.GetVsHierarchyFromFilepath(filename);

            if (hierarchy != null)
            {
                VsHierarchyHelper.AddFilesToProject(hierarchy, assetDirectory, assetContentFiles, Constants.GroupableFileExtensions, false);
            }
        }
    }
}
