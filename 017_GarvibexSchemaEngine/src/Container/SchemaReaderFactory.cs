/*
 * Picks the concrete SchemaReader for a container type: direct database sources go to the SQL
 * Server reader factory, snapshots get a SnapshotSchemaReader, and any other type falls back to an
 * EmptySchemaReader built from the mode alone.
 */
using System;
using Garvibex.SchemaEngine.Container.SQLServer;
using Garvibex.SchemaEngine.Enumerations;

namespace Garvibex.SchemaEngine.Container
{
	public static class SchemaReaderFactory
	{
		//==================================================================================
		public static SchemaReader CreateSchemaReaderForSource(ContainerType sourceType, ContainerMode mode)
		{
			// Only the Empty case builds its reader without a source string, so this overload
			// rejects every other type instead of handing it a null source.
			if (sourceType != ContainerType.Empty)
			{
				throw new InvalidOperationException("The two argument GetSchemaReaderForSource overload is only applicable to ContainerType.Empty");
			}
			return CreateSchemaReaderForSource(null, sourceType, mode);
		}

		//==================================================================================
		public static SchemaReader CreateSchemaReaderForSource(string source, ContainerType sourceType, ContainerMode mode)
		{
			SchemaReader returnValue;
			switch (sourceType)
			{
				case ContainerType.DatabaseDirect:
					returnValue = SqlServerSchemaReaderFactory.GetSpecificSqlServerSchemaReader(source, mode);
					break;
				case ContainerType.Snapshot:
					returnValue = new SnapshotSchemaReader(source, mode);
					break;
				default:
					returnValue = new EmptySchemaReader(mode);
					break;
			}

			return returnValue;
		}
	}
}
