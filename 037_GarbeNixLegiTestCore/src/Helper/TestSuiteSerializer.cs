using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

using GarbeNix.Common;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Schema;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Test Suite file deserializer.
    /// </summary>
    public static class TestSuiteSerializer
    {
        /// <summary>
        /// The asset suffix used for asset variable value collection files.
        /// </summary>
        public const string AssetsFolderNameFormat = "{0}_Assets";

        /// <summary>
        /// Serializes the test suite.
        /// </summary>
        /// <param name="testSuite">The test suite, which to serialize.</param>
        /// <param name="testSuiteFileName">The file name of the exported test suite xml.  Useful for asset file naming.</param>
        /// <param name="assetContentFiles">The asset content files of the test suite.</param>
        public static void Serialize(this ITestSuite testSuite, string testSuiteFileName, out IList<string> assetContentFiles)
        {
            // LastAssetContentPath is set and the suite file saved before any asset is written, so
            // the saved suite records only the leaf folder name of the previous asset path, or
            // empty when there was none.
            if (testSuite == null)
            {
                throw new ArgumentNullException("testSuite");
            }

            if (string.IsNullOrEmpty(testSuiteFileName))
            {
                throw new ArgumentNullException("testSuiteFileName");
            }

            // The asset folder sits beside the suite file and is named after the suite, e.g.
            // "C:\Tests\a.xml" with name "My Suite" gives "C:\Tests\<safe name>_Assets", the safe
            // name coming from GetSafeFileName with '_'.
            string assetFolderName = GenerateAssetPathFrom(testSuiteFileName, testSuite.Name);
            if (!Directory.Exists(assetFolderName))
            {
                Directory.CreateDirectory(assetFolderName);
            }

            testSuite.LastAssetContentPath = string.IsNullOrEmpty(testSuite.Assets.AssetPath) ? string.Empty : Path.GetFileName(testSuite.Assets.AssetPath);
            testSuite.SaveContentTo(testSuiteFileName);

            var contentFiles = new List<string>();
            // Every collection is repointed at the new folder before its assets are written, so
            // WriteContentFor and GetAssetFileName both resolve inside it.
            foreach (var assets in testSuite.GetAllAssetCollections())
            {
                assets.AssetPath = assetFolderName;
                foreach (var asset in assets)
                {
                    // An asset is written when its content is in memory or its file is missing
                    // here; an unloaded asset whose file already exists keeps that file untouched.
                    string file = assets.GetAssetFileName(asset);

                    // if asset content is loaded, or the file does not exist...write it.
                    if (asset.IsContentLoaded || !File.Exists(file))
                    {
                        assets.WriteContentFor(asset);
                    }

                    // Only files that exist after writing are reported, so an asset whose write
                    // produced no file is left out of assetContentFiles.
                    if (File.Exists(file))
                    {
                        contentFiles.Add(file);
                    }
                }
            }

            assetContentFiles = contentFiles;
            // The suite is marked clean only after every asset has been written; an exception
            // before this leaves IsDirty as it was.
            testSuite.IsDirty = false;
        }

        /// <summary>
        /// Gets the asset content files of the test suite.
        /// </summary>
        /// <param name="testSuite">The test suite to extract content files from.</param>
        /// <returns>The combined asset files for the <paramref name="testSuite"/>.</returns>
        public static IEnumerable<string> GetAssetContentFiles(this ITestSuite testSuite)
        {
            // Lists existing files only, using each collection's current AssetPath; assets with no
            // file on disk are skipped.
            return testSuite.GetAllAssetCollections().SelectMany(c => c.Select(c.GetAssetFileName)).Where(File.Exists);
        }

        /// <summary>
        /// Deserializes the specified test suite.
        /// </summary>
        /// <param name="testSuiteStream">The test suite.</param>
        /// <param name="assetPath">The asset path.</param>
        /// <param name="loadAssetContent">if set to <c>true</c> [load asset content].</param>
        /// <returns>
        /// The test suite object.
        /// </returns>
        public static TestSuite Deserialize(Stream testSuiteStream, string assetPath, bool loadAssetContent)
        {
            if (testSuiteStream == null)
            {
                throw new ArgumentNullException("testSuiteStream");
            }

            // Assets are pointed at the caller's assetPath as given; the suite name is not changed
            // from any file name here.
            var rv = new TestSuite();
            rv.LoadContentFrom(testSuiteStream);

            rv.GetAllAssetCollections().Each(x => x.AssetPath = assetPath);
            return ProcessDeserializedTestSuite(rv, loadAssetContent);
        }

        /// <summary>
        /// Deserializes the specified test suite.
        /// </summary>
        /// <param name="testSuiteFileName">The file path to the test suite to load.</param>
        /// <param name="loadAssetContent">if set to <c>true</c> [load asset content].</param>
        /// <returns>
        /// The test suite object.
        /// </returns>
        public static TestSuite Deserialize(string testSuiteFileName, bool loadAssetContent)
        {
            if (string.IsNullOrEmpty(testSuiteFileName))
            {
                throw new ArgumentNullException("testSuiteFileName");
            }

            // Revalidation stays off while content is loaded and assets are moved, and is switched
            // back on in ProcessDeserializedTestSuite.
            var rv = new TestSuite { DisableRevalidation = true };
            rv.LoadContentFrom(testSuiteFileName);

            // The name comes from the file name, so the asset folder follows a renamed suite file,
            // and assets are moved into it below.
            string assetPath = ApplyNameAndAssetPath(testSuiteFileName, rv);

            // transient migrate code to support the 'don't use embedded assembly/ductype' change.
            if (!string.IsNullOrEmpty(rv.LastAssetContentPath))
            {
                // 1. check the old LastAssetContentPath folder right below the test suite file.
                MoveAssetsFromOldPath(Path.GetDirectoryName(testSuiteFileName) + "\\" + rv.LastAssetContentPath, assetPath, rv);
            }

            // 2. check the folder of the test suite file itself.
            MoveAssetsFromOldPath(Path.GetDirectoryName(testSuiteFileName), assetPath, rv);
            return ProcessDeserializedTestSuite(rv, loadAssetContent);
        }

        /// <summary>
        /// Copies each asset file found under oldAssetPath into the current asset folder and
        /// deletes the old copy; a missing or invalid old folder, or one equal to the current
        /// folder ignoring case, does nothing.
        /// </summary>
        private static void MoveAssetsFromOldPath(string oldAssetPath, string assetPath, ITestSuite testSuite)
        {
            // see if content is in the old location 
            // (relative position to the serialized test suite file name and LastAssetPath.
            bool exists;
            try
            {
                exists = Directory.Exists(oldAssetPath);
            }
            catch (IOException)
            {
                // path is invalid, ignore.
                exists = false;
            }

            if (!exists || string.Equals(assetPath, oldAssetPath, StringComparison.OrdinalIgnoreCase))
            {
                return;
            }

            foreach (var asset in testSuite.GetAllAssets())
            {
                // The old file name is built for the old folder; the new one uses the collection's
                // AssetPath, already set by ApplyNameAndAssetPath.
                string oldFileName = asset.OwningCollection.GetAssetFileName(asset, oldAssetPath);
                if (!File.Exists(oldFileName))
                {
                    continue;
                }

                string fileName = asset.OwningCollection.GetAssetFileName(asset);
                if (!Directory.Exists(assetPath))
                {
                    Directory.CreateDirectory(assetPath);
                }

                // overwrite any file that might exist.
                File.Copy(oldFileName, fileName, true);
                // Delete runs only after a successful copy, so a failed copy leaves the old file
                // in place.
                File.Delete(oldFileName);
            }
        }

        /// <summary>
        /// Applies the name and asset path from the file name.
        /// </summary>
        /// <param name="testSuiteFileName">Name of the test suite file.</param>
        /// <param name="testSuite">The test suite.</param>
        /// <returns>The asset path.</returns>
        public static string ApplyNameAndAssetPath(string testSuiteFileName, ITestSuite testSuite)
        {
            if (testSuite == null)
            {
                throw new ArgumentNullException("testSuite");
            }

            // An empty or whitespace file name stem keeps the suite's existing name.
            string derivedName = Path.GetFileNameWithoutExtension(testSuiteFileName);
            if (!string.IsNullOrWhiteSpace(derivedName))
            {
                testSuite.Name = derivedName;
            }

            string assetPath = GenerateAssetPathFrom(testSuiteFileName, testSuite.Name);
            testSuite.GetAllAssetCollections().Each(x => x.AssetPath = assetPath);

            return assetPath;
        }

        /// <summary>
        /// Processes the test suite after deserialization (i.e. loads asset content).
        /// </summary>
        /// <param name="testSuite">The deserialized test suite.</param>
        /// <param name="loadAssetContent">if set to <c>true</c> [load asset content].</param>
        /// <returns>The processed/loaded test suite.</returns>
        private static TestSuite ProcessDeserializedTestSuite(TestSuite testSuite, bool loadAssetContent)
        {
            // Content is read for every asset before revalidation, so validation sees the loaded
            // content.
            if (loadAssetContent)
            {
                foreach (ITestAsset v in testSuite.GetAllAssets())
                {
                    v.OwningCollection.ReadContentFor(v);
                }
            }

            // Reset DisableRevalidation for callers who set it during load; Revalidate then runs
            // once over the finished suite.
            testSuite.DisableRevalidation = false;
            testSuite.Revalidate();

            // revalidate can cause dirty to be marked, reset it because we have read all content from disk.
            testSuite.IsDirty = false;

            return testSuite;
        }

        /// <summary>
        /// Deserializes the specified test suite.
        /// </summary>
        /// <param name="testSuiteContent">Content of the test suite.</param>
        /// <param name="testSuiteFileName">Name of the test suite file.</param>
        /// <param name="loadAssetContent">if set to <c>true</c> [load asset content].</param>
        /// <returns>The test suite object.</returns>
        public static TestSuite DeserializeFromContent(string testSuiteContent, string testSuiteFileName, bool loadAssetContent)
        {
            // The name used for the asset path is the one read from the content, not the file
            // name; the returned value of LoadContentFromString is not used.
            var suite = new TestSuite();
            suite.LoadContentFromString(testSuiteContent);

            string assetPath = GenerateAssetPathFrom(testSuiteFileName, suite.Name);
            suite.GetAllAssetCollections().Each(x => x.AssetPath = assetPath);

            return ProcessDeserializedTestSuite(suite, loadAssetContent);
        }

        private static string GenerateAssetPathFrom(string testSuiteFileName, string name)
        {
            string folderName = GetAssetFolderNameFrom(name);
            // GetDirectoryName returns null for a root or null path; the folder name alone is then
            // returned, relative to the current directory.
            string dirName = Path.GetDirectoryName(testSuiteFileName);
            if (dirName != null)
            {
                dirName += "\\";
            }
            else
            {
                dirName = string.Empty;
            }

            return dirName + folderName;
        }

        private static string GetAssetFolderNameFrom(string suiteName)
        {
            return string.Format(System.Globalization.CultureInfo.InvariantCulture, AssetsFolderNameFormat, suiteName.GetSafeFileName('_'));
        }
    }
}
