/*
 * Pairs a source and target file path for insertion into a project and records whether content has
 * to be copied from one to the other.
 */
using System;
using EnvDTE;

namespace GarbeNix.LegiTest.VsExtension.Helper
{
    /// <summary>
    /// Represents a candidate for insertion into the active project, including source and target.
    /// </summary>
    internal class ProjectItemCandidate
    {
        public ProjectItemCandidate(string sourceFileName, string targetFileName)
        {
            if (string.IsNullOrEmpty(sourceFileName))
            {
                throw new ArgumentNullException("sourceFileName");
            }

            if (string.IsNullOrEmpty(targetFileName))
            {
                throw new ArgumentNullException("targetFileName");
            }

            SourceFileName = sourceFileName;
            TargetFileName = targetFileName;
            // Copying is needed only when the paths differ ignoring case, so "A.cs" and "a.CS"
            // give false; the public setter lets callers change this later.
            ShouldCopyContent = !string.Equals(SourceFileName, TargetFileName, StringComparison.OrdinalIgnoreCase);
        }

        public string SourceFileName { get; private set; }

        public string TargetFileName { get; private set; }

        public ProjectItem ProjectItem { get; set; }

        public bool ShouldCopyContent { get; set; }
    }
}
