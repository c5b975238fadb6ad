/*
 * Ties one hash output column to its hasher and to the ordered list of input columns that feed it.
 * HashTransform builds one of these per output column at setup. For each row it walks the inputs
 * by index, concatenates their bytes and calls CreateHash to get the text it writes back.
 */
namespace GarbeNix.TaskFactory.Components.Transforms.Hash
{
    using System.Collections.Generic;

    public class HashOutputColumn
    {
        internal readonly IHasher _hasher;
        internal readonly int _outputColumnId;
        internal readonly List<HashInputColumn> _inputColumns;

        public HashOutputColumn(IHasher hasher, int outputColumnId)
        {
            _hasher = hasher;
            _outputColumnId = outputColumnId;
            _inputColumns = new List<HashInputColumn>();
        }

        public int OutputColumnId
        {
            get
            {
                return _outputColumnId;
            }
        }

        /// <summary>
        /// Contains uses default equality, which for HashInputColumn as shown compares references,
        /// so only re-adding the same instance is skipped; the returned index is that instance's
        /// position in the list.
        /// </summary>
        public int Add(HashInputColumn columnId)
        {
            if (!_inputColumns.Contains(columnId))
                _inputColumns.Add(columnId);

            return _inputColumns.LastIndexOf(columnId);
        }

        public int Count
        {
            get
            {
                return _inputColumns.Count;
            }
        }

        public HashInputColumn this[int index]
        {
            get
            {
                return _inputColumns[index];
            }
            set
            {
                _inputColumns[index] = value;
            }
        }

        public string CreateHash(byte[] data, int bufferUsed)
        {
            return _hasher.CreateHash(data, bufferUsed);
        }
    }
}
