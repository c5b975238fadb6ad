/*
 * Immutable pairing of an object read delegate with the database object subclass it serves; the
 * constructor fixes both values and read-only getters expose them.
 */
using Garvibex.SchemaEngine.Enumerations;

namespace Garvibex.SchemaEngine.Container
{
	internal class SchemaReadObjectType
	{
		private readonly ObjectReadDelegate _readDelegate;
		private readonly DatabaseObjectSubClass _objectSubClass;

		public ObjectReadDelegate ReadDelegate
		{
			get { return _readDelegate; }
		}

		public DatabaseObjectSubClass ObjectSubClass
		{
			get { return _objectSubClass; }
		}

		public SchemaReadObjectType(ObjectReadDelegate readDelegate, DatabaseObjectSubClass objectSubClass)
		{
			_readDelegate = readDelegate;
			_objectSubClass = objectSubClass;
		}
	}
}
