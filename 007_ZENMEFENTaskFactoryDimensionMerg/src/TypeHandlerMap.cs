/*
 * Turns an ordered list of column values into one byte array and back, and orders two such rows.
 * It uses one handler per column type, built by TypeHandlerFactory in the order the types are
 * given. Write, Read and both Compare overloads walk the handlers by the same index. The byte
 * layout is each handler's output joined in order, so only a map built from the same type list can
 * read it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    public interface ITypeHandlerMap
    {
        byte[] Write(ICollection<object> values);
        object[] Read(byte[] data);
        int Compare(byte[] leftData, byte[] rightData);
        int Compare(ICollection<object> leftValues, ICollection<object> rightValues);
    }

    public class TypeHandlerMap : ITypeHandlerMap
    {
        private readonly List<ITypeComparer> _handlers;

        public List<ITypeComparer> Handlers => _handlers;

        /// <summary>
        /// A null type list throws; an empty list gives a map with no handlers, whose Write returns
        /// an empty array and whose Compare always returns 0.
        /// </summary>
        public TypeHandlerMap(IEnumerable<Type> types)
        {
            if (types == null)
            {
                throw new ArgumentNullException("types");
            }

            _handlers = new List<ITypeComparer>(types.Select(TypeHandlerFactory.Create));
        }

        public byte[] Write(ICollection<object> values)
        {
            // Values are paired with handlers by position in the collection's enumeration order,
            // so the caller must pass them in the same order as the types.
            if (_handlers.Count != values.Count)
            {
                throw new InvalidOperationException("The number of handlers does not match the number of values passed to the function.");
            }

            using (var stream = new MemoryStream())
            {
                using (var writer = new BinaryWriter(stream, Encoding.UTF8))
                {
                    for (var index = 0; index < _handlers.Count; index++)
                    {
                        _handlers[index].Write(values.ElementAt(index), writer);
                    }
                }

                // ToArray runs after the writer is disposed, which a closed MemoryStream allows,
                // so everything the writer wrote is in the array.
                return stream.ToArray();
            }
        }

        public object[] Read(byte[] data)
        {
            var returnValue = new object[_handlers.Count];

            using (var s = new MemoryStream(data))
            using (var br = new BinaryReader(s, Encoding.UTF8))
            {
                // Reads exactly one value per handler; any bytes after the last column are
                // ignored.
                for (var index = 0; index < _handlers.Count; index++)
                {
                    returnValue[index] = _handlers[index].Read(br);
                }
            }

            return returnValue;
        }

        public int Compare(byte[] leftData, byte[] rightData)
        {
            using (var leftStream = new MemoryStream(leftData))
            using (var rightStream = new MemoryStream(rightData))
            using (var leftReader = new BinaryReader(leftStream, Encoding.UTF8))
            using (var rightReader = new BinaryReader(rightStream, Encoding.UTF8))
            {
                // Decodes left and right one column at a time and stops at the first difference:
                // rows (5, "b", x) and (5, "a", y) are decided by the second handler's
                // CompareKeys, and the third column is never read.
                for (var index = 0; index < _handlers.Count; index++)
                {
                    var handler = _handlers[index];

                    var leftValue = handler.Read(leftReader);
                    var rightValue = handler.Read(rightReader);

                    var comparison = handler.CompareKeys(leftValue, rightValue);

                    if (comparison != 0)
                    {
                        return comparison;
                    }
                }
            }

            return 0;
        }

        public int Compare(ICollection<object> leftValues, ICollection<object> rightValues)
        {
            // Same column-by-column order as the byte overload, but on values that are already
            // decoded, with both rows required to match the handler count.
            if (_handlers.Count != leftValues.Count || _handlers.Count != rightValues.Count)
            {
                throw new InvalidOperationException("The number of handlers does not match the number of values passed to the function.");
            }

            for (var index = 0; index < _handlers.Count; index++)
            {
                var comparison = _handlers[index].CompareKeys(leftValues.ElementAt(index), rightValues.ElementAt(index));
                if (comparison != 0)
                {
                    return comparison;
                }
            }

            return 0;
        }
    }
}
