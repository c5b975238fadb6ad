using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Components.Transforms.Hash
{
    /// <summary>
    /// Pairs one output column ID with the IHasher that fills it and the ordered list of input
    /// columns whose values feed that hash.
    /// </summary>
    public class HashOutputColumn
    {
        internal readonly IHasher hasher;
        internal readonly int outputColumnId;
        internal readonly List<HashInputColumn> inputColumns; 

        public HashOutputColumn(IHasher hasher, int outputColumnId)
        {
            this.hasher = hasher;
            this.outputColumnId = outputColumnId;
            inputColumns = new List<HashInputColumn>();
        }

        public int OutputColumnId
        {
            get { return outputColumnId; }
        }

        /// <summary>
        /// Adds the instance only if that same object is not already in the list, then returns its
        /// position. With no duplicates, LastIndexOf finds its only index: adding A, B and then A
        /// again returns 0, 1, 0.
        /// </summary>
        public int Add(HashInputColumn columnId)
        {
            if(!inputColumns.Contains(columnId))
                inputColumns.Add(columnId);      
            return inputColumns.LastIndexOf(columnId);           
        }

        public int Count
        {
            get { return inputColumns.Count; }    
        }

        public HashInputColumn this[int index]
        {
            get { return inputColumns[index]; }
            set { inputColumns[index] = value; }
        }

        /// <summary>
        /// Forwards to the hasher so that only the first bufferUsed bytes of data are hashed. An
        /// oversized, reused buffer can therefore be passed.
        /// </summary>
        public string CreateHash(byte[] data, int bufferUsed)
        {
            return hasher.CreateHash(data, bufferUsed);
        }
    }

}
