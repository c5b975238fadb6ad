using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Publishing
{
    /// <summary>
    /// Provides a file-based publish target.
    /// </summary>
    public class FilePublishTarget : IPublishTarget
    {
        /// <summary>
        /// Gets a value indicating whether this instance is valid.
        /// </summary>
        /// <value><c>true</c> if this instance is valid; otherwise, <c>false</c>.</value>
        public bool IsValid
        {
            // True only while the folder exists. A null or empty TargetPath gives false, because
            // Directory.Exists returns false for it.
            get { return Directory.Exists(TargetPath); }
        }

        /// <summary>
        /// Gets the name of the file publish target.
        /// </summary>
        /// <value>The name.</value>
        public string Name
        {
            get { return "File path"; }
        }

        /// <summary>
        /// Gets or sets the target path.
        /// </summary>
        /// <value>The target path.</value>
        public string TargetPath { get; set; }

        /// <summary>
        /// Gets a string that describes the target path.
        /// </summary>
        /// <value>A file path.</value>
        public string TargetDescription
        {
            get { return TargetPath; }
        }

        /// <summary>
        /// Publishes the specified main assembly at the target path.
        /// </summary>
        /// <param name="mainAssemblyPath">The main assembly path.</param>
        /// <param name="referencedAssemblyPaths">The referenced assembly paths.</param>
        /// <param name="parameterSets">The parameter sets.</param>
        /// <param name="runTestsAfterPublish">if set to <c>true</c> the tests will be run after publish.</param>
        /// <returns>
        ///   <c>true</c> if the assemblies were published successfully; otherwise, <c>false</c>.
        /// </returns>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="mainAssemblyPath"/> is <see langword="null" />.
        /// <para>- or -</para>
        /// <paramref name="parameterSets"/> is <see langword="null" />.
        /// <para>- or -</para>
        /// <paramref name="referencedAssemblyPaths"/> is <see langword="null" />.
        /// </exception>
        public bool Publish(string mainAssemblyPath, IEnumerable<string> referencedAssemblyPaths,
            ICollection<PublishableParameterSet> parameterSets, bool runTestsAfterPublish)
        {
            if (referencedAssemblyPaths == null)
            {
                throw new ArgumentNullException("referencedAssemblyPaths");
            }
            if (parameterSets == null)
            {
                throw new ArgumentNullException("parameterSets");
            }
            if (String.IsNullOrWhiteSpace(mainAssemblyPath))
            {
                throw new ArgumentNullException("mainAssemblyPath");
            }

            //Copy the main and referenced assemblies.
            foreach (String fileName in BuildPublisher.FilterAssemblyPaths(referencedAssemblyPaths.Concat(new[] { mainAssemblyPath })))
            {
                //Get the file name
                String name = Path.GetFileName(fileName);

                // Skips paths that end in a directory separator, because they have no file name to
                // copy.
                if (String.IsNullOrWhiteSpace(name))
                {
                    continue;
                }
                //Combine the target directory and the file name.
                String destFileNAme = Path.Combine(TargetPath, name);

                //Copy the input file to the output file.
                File.Copy(fileName, destFileNAme, true);
            }

            // Copy parameter sets.
            foreach (PublishableParameterSet parameterSet in parameterSets)
            {
                // The set's name is made file-system safe by replacing characters with '_'. Two
                // sets whose names become the same after this write to one file, and the later set
                // wins.
                File.WriteAllText(
                    Path.Combine(TargetPath, parameterSet.Name.GetSafeFileName('_')),
                    parameterSet.Element.ToString(), Encoding.UTF8);
            }

            // Always returns true. Failures surface as exceptions from the file operations
            // instead.
            return true;
        }

        /// <summary>
        /// Returns a <see cref="System.String" /> that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="System.String" /> that represents this instance.
        /// </returns>
        public override string ToString()
        {
            return Name;
        }
    }
}
