/*
 * Signature of a step that reads rows from an IDataReader into a SchemaContainer.
 */
using System.Data;

namespace Garvibex.SchemaEngine.Container
{
    internal delegate void ObjectReadDelegate(IDataReader dataReader, SchemaContainer container);
}
