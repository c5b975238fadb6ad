/*
 * Contract for saving a collection's contents to a stream and loading them back.
 */
using System.IO;

namespace GarbeNix.Common.Collections.Generic
{
	public interface IPersistableCollection
	{
		void SaveContentTo(Stream stream);
		void LoadContentFrom(Stream stream);
	}
}
