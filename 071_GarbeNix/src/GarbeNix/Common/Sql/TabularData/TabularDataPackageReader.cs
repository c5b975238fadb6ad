using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Dynamic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Json;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Sql.TabularData
{
	/// <summary>Reads Tabular Data Model packages</summary>
	public class TabularDataPackageReader
	{
		private const string JsonFileExtension = ".json";
		private readonly IList<string> _errorMessages;
		private readonly string _packagesFolderPath;

		/// <summary>Constructs an instance for reading packages from the specified folder</summary>
		/// <param name="packagesFolderPath">Specifies the folder from which to read packages</param>
		public TabularDataPackageReader(string packagesFolderPath)
		{
			// A whitespace-only path is rejected here, while validity of the path is checked only
			// on reading.
			if (string.IsNullOrWhiteSpace(packagesFolderPath))
			{
				throw new ArgumentNullException("packagesFolderPath");
			}
			_packagesFolderPath = packagesFolderPath;
			_errorMessages = new List<string>();
		}

		/// <summary>Gets the error messages generated during package reading</summary>
		public ReadOnlyCollection<string> ErrorMessages => new ReadOnlyCollection<string>(_errorMessages);

		/// <summary>Reads all packages in the package folder</summary>
		/// <returns>An enumeration of the packages that were read</returns>
		/// <remarks>
		/// Handles package reading exceptions so that failure whilst reading any single file
		/// does not invalidate results from reading the remaining files
		/// </remarks>
		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Do not want to fail for entire directory when reading a single file throws")]
		public IEnumerable<TabularDataPackage> ReadPackages()
		{
			if (!FileHelper.IsValidFolderName(_packagesFolderPath))
			{
				throw new InvalidDataException("Package folder path is not a valid folder path");
			}
			var di = new DirectoryInfo(_packagesFolderPath);
			if (!di.Exists)
			{
				throw new DirectoryNotFoundException(string.Format(CultureInfo.CurrentCulture,
					"Directory at '{0}' does not exist", _packagesFolderPath));
			}
			// Errors are reset only once enumeration begins, because this method is an iterator.
			// Reading ErrorMessages before then shows the previous run.
			_errorMessages.Clear();

			foreach (FileInfo fileInfo in di.EnumerateFiles().Where(x =>
				x.Extension.Equals(JsonFileExtension, StringComparison.OrdinalIgnoreCase)))
			{
				TabularDataPackage package = null;
				try
				{
					package = ReadJsonFile(fileInfo);
				}
				catch (Exception ex)
				{
					// Only the message is kept, so the file that failed is identified only if the
					// exception text names it.
					_errorMessages.Add(ex.Message);
				}
				// Files that are empty or fail are skipped, so the count of packages can be lower
				// than the count of JSON files.
				if (package == null) continue;
				yield return package;
			}
		}

		[SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "This is the Microsoft recommended fixfor for CA2202")]
		private static TabularDataPackage ReadJsonFile(FileSystemInfo fileInfo)
		{
			if (fileInfo == null)
			{
				throw new ArgumentNullException("fileInfo");
			}
			if (!fileInfo.Exists)
			{
				throw new FileNotFoundException(string.Format(CultureInfo.CurrentCulture,
					"No tabular data package found at '{0}'", fileInfo));
			}
			string contents;
			// The stream is disposed in finally as well as by the reader; disposing twice is
			// harmless for FileStream.
			FileStream fs = null;
			try
			{
				fs = new FileStream(fileInfo.FullName, FileMode.Open, FileAccess.Read);
				using (var fileReader = new StreamReader(fs))
				{
					contents = fileReader.ReadToEnd();
				}
			}
			finally
			{
				fs?.Dispose();
			}
			if (string.IsNullOrEmpty(contents))
			{
				// An empty file counts as no package and adds no error message.
				return null;
			}
			var result = TabularDataTypeHelper.DeserializeObject<TabularDataPackage>(contents);
			// FilePath is not a data member, so it is set here after deserializing.
			result.FilePath = fileInfo.FullName;
			return result;
		}
	}
}
