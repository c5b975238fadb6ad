/*
 * Builds a new T from each row of a data reader, letting it fill itself from the current row, and
 * adds it to a schema container or a list.
 */
using System.Collections.Generic;
using System.Data;
using Garvibex.SchemaEngine.SchemaElements;

namespace Garvibex.SchemaEngine.Container
{
	internal static class SchemaObjectReader<T> where T : SysEntry, new()
	{
		public static void ReadObjects(SchemaContainer container, IDataReader dataReader)
		{
			bool eof = false;

			// With no rows nothing is added; after this one Read call, only a true result from
			// FromDataReader ends the loop.
			if (dataReader.Read())
			{
				while (!eof)
				{
					var o = new T ();
					eof = o.FromDataReader(dataReader);

					container.Add(o);
				}
			}
		}

		public static void ReadObjects(List<T> list, IDataReader dataReader)
		{
			bool eof = false;

			// Same loop as above, filling the list instead.
			if (dataReader.Read())
			{
				while (!eof)
				{
					var o = new T();
					eof = o.FromDataReader(dataReader);

					list.Add(o);
				}
			}
		}
	}
}
