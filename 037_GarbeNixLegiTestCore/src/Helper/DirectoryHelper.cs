using System;
using System.IO;
using System.Linq;

namespace GarbeNix.LegiTest.Core.Helper
{
	/// <summary>
	/// Contains helper methods to work with directories.
	/// </summary>
	public static class DirectoryHelper
	{
		/// <summary>
		/// Copies the contents of the source directory to the target directory
		/// preserving the folder structure. Example: sourceDirectory = "c:\SOURCE" targetDirectory = "c:\TARGET"
		/// will copy "c:\SOURCE\SUBDIR\test.txt" to "C:\TARGET\SUBDIR\test.txt"
		/// </summary>
		/// <param name="sourceDirectory">The source directory.</param>
		/// <param name="targetDirectory">The target directory.</param>
		/// <param name="overwrite">if set to <c>true</c> [overwrite].</param>
		public static void Copy(string sourceDirectory, string targetDirectory, bool overwrite)
		{
			#region Parameter Validation
			if (sourceDirectory == null)
			{
				throw new ArgumentNullException("sourceDirectory");
			}
			if (targetDirectory == null)
			{
				throw new ArgumentNullException("targetDirectory");
			} 
			#endregion

			// Trailing backslashes are trimmed so Substring on the source length starts the
			// relative part at a separator, e.g. "c:\SOURCE\" becomes "c:\SOURCE" and
			// "c:\SOURCE\SUBDIR" maps to "c:\TARGET\SUBDIR".
			sourceDirectory = sourceDirectory.TrimEnd('\\');
			targetDirectory = targetDirectory.TrimEnd('\\');
			if (!Directory.Exists(targetDirectory))
			{
				Directory.CreateDirectory(targetDirectory);
			}

			// All subdirectories are created first so every File.Copy below has an existing target
			// folder, including empty source folders.
			foreach (string target in Directory.GetDirectories(sourceDirectory, "*", SearchOption.AllDirectories).Select(sourceDir => targetDirectory + sourceDir.Substring(sourceDirectory.Length)).Where(target => !Directory.Exists(target)))
			{
				Directory.CreateDirectory(target);
			}

			foreach (string currentFile in Directory.GetFiles(sourceDirectory, "*.*", SearchOption.AllDirectories))
			{
				string targetFile = targetDirectory + currentFile.Substring(sourceDirectory.Length);
				// With overwrite false, an existing target file throws and stops the copy midway,
				// leaving earlier files copied.
				File.Copy(currentFile, targetFile, overwrite: overwrite);
			}
		}
	}
}
