/*
 * Describes a file type by title, extension and filter, and matches names.
 */
using System;

namespace GarbeNix.Common.Interfaces
{
	public interface IFileType
	{
		bool Matches(String fileName);

		String Title { get; }

		String Extension { get; }

		String Filter { get; }
	}
}
