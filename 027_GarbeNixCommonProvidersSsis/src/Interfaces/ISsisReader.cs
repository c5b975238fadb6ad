/*
 * Applies a pre-filter to file-system objects and returns the matching entries as a set of
 * strings.
 */
using System.Collections.Generic;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Providers.Ssis.Interfaces
{
	public interface ISsisReader
	{
		ISet<string> GetReadableFileSystemObjects(IFilterProvider preFilterProvider, IList<FileSystemObject> fileSystemObjects);
	}
}
