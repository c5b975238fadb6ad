namespace GarbeNix.UI.Sql.Messages
{
	using GarbeNix.Common.Wrappers;
	using System.Collections.Generic;

	/// <summary>
	/// A message publishing the list of loaded a file system objects.
	/// </summary>
	public sealed class FileSystemObjectsLoadedMessage
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="FileSystemObjectsLoadedMessage" /> class.
		/// </summary>
		/// <param name="fileSystemObjects">The file system objects that were loaded.</param>
		public FileSystemObjectsLoadedMessage(IEnumerable<FileSystemObject> fileSystemObjects)
		{
			this.FileSystemObjects = fileSystemObjects;
		}

		/// <summary>
		/// Gets the file system objects.
		/// </summary>
		public IEnumerable<FileSystemObject> FileSystemObjects { get; private set; }
	}
}
