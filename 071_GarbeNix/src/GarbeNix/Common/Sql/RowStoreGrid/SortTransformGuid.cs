using System;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    /// A GUID that sorts by its 16 bytes in the order <see cref="Guid.ToByteArray"/> gives them,
    /// byte by byte.
    /// </summary>
    [Serializable]
    public struct SortTransformGuid : IComparable<SortTransformGuid>, IEquatable<SortTransformGuid>
    {
        private readonly Guid _value;

        public SortTransformGuid(Guid value)
        {
            _value = value;
        }

        public SortTransformGuid(byte[] value)
        {
            _value = new Guid(value);
        }

        public Guid Value
        {
            get { return _value; }
        }

        public int CompareTo(SortTransformGuid other)
        {
            var left = _value.ToByteArray();
            var right = other._value.ToByteArray();
            for (var i = 0; i < left.Length; i++)
            {
                if (left[i] != right[i])
                {
                    return left[i].CompareTo(right[i]);
                }
            }

            return 0;
        }

        public bool Equals(SortTransformGuid other)
        {
            return _value == other._value;
        }

        public override bool Equals(object obj)
        {
            return obj is SortTransformGuid && Equals((SortTransformGuid)obj);
        }

        public override int GetHashCode()
        {
            return _value.GetHashCode();
        }

        public byte[] ToByteArray()
        {
            return _value.ToByteArray();
        }

        public override string ToString()
        {
            return _value.ToString();
        }
    }
}
