/*
 * Turns directories, files and drives into FileSystemObject values and trims a selection down to
 * its topmost items. LoadChildrenOfFolder checks that the folder exists, then yields its
 * subfolders (through GetSubfolders) before its files. It skips any entry marked hidden,
 * temporary, system or offline, and any entry whose read is denied. LoadLocalDrives builds one
 * object per ready drive. GetAncestorsOnly keeps only the objects with no selected ancestor, using
 * HasClosestAncestorSelected to walk each Parent chain.
 */
namespace GarbeNix.Common
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Management;
    using GarbeNix.Common.Enums;
    using GarbeNix.Common.Wrappers;

    [Localizable(false)]
    public static class FileSystemHelper
    {
        /// <summary>
        /// Loads all the files and subfolders in the specified parent folder path.
        /// </summary>
        /// <param name="parentFolderFullPath">Represents the full path of the parent folder whose children we are loading. This value cannot be <c>null</c>.</param>
        /// <returns>An <see cref="IEnumerable{T}"/> of <see cref="FileSystemObject"/>, containing all the files and folders in the directory. This value cannot be <c>null</c>.</returns>
        /// <exception cref="DirectoryNotFoundException">Occurs when the parent folder does not exist.</exception>
        /// <exception cref="IOException">Occurs when some other error occurs.</exception>
        public static IEnumerable<FileSystemObject> LoadChildrenOfFolder(string parentFolderFullPath)
        {
            // The existence check runs as soon as this method is called, not when the result is
            // enumerated, so a missing folder throws at once.
            var parentFolderInfo = new DirectoryInfo(parentFolderFullPath);

            if (!parentFolderInfo.Exists)
            {
                throw new DirectoryNotFoundException(
                        string.Format(
                            CultureInfo.CurrentCulture,
                            Resources.DirectoryNotFoundWithFullPath,
                            parentFolderInfo.FullName));
            }

            //// Sub-folders.
            IEnumerable<FileSystemObject> subfolders = GetSubfolders(parentFolderInfo.GetDirectories());
            
            //// Files.
            var files = parentFolderInfo.GetFiles()
                .Where(fileInfo => 
                    ((fileInfo.Attributes & FileAttributes.Hidden) != FileAttributes.Hidden) &&
                    ((fileInfo.Attributes & FileAttributes.Temporary) != FileAttributes.Temporary) &&
                    ((fileInfo.Attributes & FileAttributes.System) != FileAttributes.System) &&
                    ((fileInfo.Attributes & FileAttributes.Offline) != FileAttributes.Offline))
                .Select(fileInfo => {
                    // An entry that can't be read for lack of permission becomes null here and is
                    // then dropped by the Where below.
                    try
                    {
                        return new FileSystemObject(fileInfo.FullName, fileInfo.Name, fileInfo.Length, FileSystemObjectType.File, fileInfo.CreationTime, fileInfo.LastWriteTime, false);
                    }
                    catch (UnauthorizedAccessException)
                    {
                        ////Access to the path or file is denied. The caller does not have the required permission.
                        return null;
                    }
                })
                .Where(fileSystemObject => fileSystemObject != null);

            // Folders come before files, and both halves are lazy, so denied entries are skipped
            // during enumeration rather than in this call.
            return subfolders.Concat(files);
        }

        /// <summary>
        /// Yields each visible subfolder with size 0 and a flag for whether it has any entry at
        /// all. That count includes hidden entries, because GetFileSystemInfos is not filtered.
        /// </summary>
        private static IEnumerable<FileSystemObject> GetSubfolders(DirectoryInfo[] children)
        {
            foreach (var directoryInfo in children
                .Where(directoryInfo =>
                    ((directoryInfo.Attributes & FileAttributes.Hidden) != FileAttributes.Hidden) &&
                    ((directoryInfo.Attributes & FileAttributes.Temporary) != FileAttributes.Temporary) &&
                    ((directoryInfo.Attributes & FileAttributes.System) != FileAttributes.System) &&
                    ((directoryInfo.Attributes & FileAttributes.Offline) != FileAttributes.Offline)))
            {
                // The object is built inside a try that has a catch, where C# forbids yield
                // return, so it is stored here and yielded after the try.
                FileSystemObject fileSystemObject = null;
                try
                {
                    fileSystemObject = new FileSystemObject(
                        directoryInfo.FullName,
                        directoryInfo.Name,
                        0,
                        FileSystemObjectType.Folder,
                        directoryInfo.CreationTime,
                        directoryInfo.LastWriteTime,
                        (directoryInfo.GetFileSystemInfos().Length > 0));
                }
                catch (UnauthorizedAccessException)
                {
                    ////Access to the path or file is denied. The caller does not have the required permission.
                }
                if (fileSystemObject != null)
                {
                    yield return fileSystemObject;
                }
            }
        }

        /// <summary>
        /// Each ready drive is named as its label plus its root: label Data on D:\ gives "Data
        /// (D:\)", and an empty label falls back to the LocalDisk resource. ToList builds the list
        /// right away, so drive errors surface in this call.
        /// </summary>
        public static IEnumerable<FileSystemObject> LoadLocalDrives() {
            return DriveInfo.GetDrives()
                .Where(driveInfo => driveInfo.IsReady)
                .Select(driveInfo => new FileSystemObject(
                    driveInfo.RootDirectory.FullName,
                    string.Format(
                        CultureInfo.CurrentCulture,
                        "{0} ({1})",
                        (!string.IsNullOrEmpty(driveInfo.VolumeLabel)) ? driveInfo.VolumeLabel : Resources.LocalDisk,
                        driveInfo.Name),
                    driveInfo.TotalSize,
                    FileSystemObjectType.Drive,
                    driveInfo.RootDirectory.CreationTime,
                    driveInfo.RootDirectory.LastWriteTime,
                    (driveInfo.RootDirectory.GetFileSystemInfos().Length > 0))).ToList();
        }

        private static bool HasClosestAncestorSelected(ICollection<FileSystemObject> externalFileSystemObjects, FileSystemObject fileSystemObject)
        {
            // Walks up the Parent links and returns true at the first ancestor found in the set,
            // at any depth. It returns false once the chain ends at null.
            var ancestor = fileSystemObject.Parent;
            while (ancestor != null)
            {
                if (externalFileSystemObjects.Contains(ancestor))
                {
                    return true;
                }

                ancestor = ancestor.Parent;
            }

            return false;
        }

        public static IEnumerable<FileSystemObject> GetAncestorsOnly(IEnumerable<FileSystemObject> fileSystemObjects) {
            if (fileSystemObjects == null)
            {
                throw new ArgumentNullException("fileSystemObjects");
            }

            // The set removes duplicate inputs and gives quick lookups, and the Where below checks
            // against it lazily when the caller enumerates.
            var selectedFileSystemObjects = new HashSet<FileSystemObject>(fileSystemObjects);

            // For example, if A, A's child B and an unrelated X are all selected, and B's Parent
            // is A, the result holds A and X.
            return selectedFileSystemObjects.Where(fileSystemObject => !HasClosestAncestorSelected(selectedFileSystemObjects, fileSystemObject));
        }
    }
}
