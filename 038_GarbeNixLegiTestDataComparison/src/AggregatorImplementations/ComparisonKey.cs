namespace AggregatorImplementations
{
    using System;

    using GarbeNix.LegiTest.DataComparison.Comparison;

    /// <summary>
    /// Key made of a value type and the way values of that type are compared.
    /// </summary>
    internal class ComparisonKey : IEquatable<ComparisonKey>
    {
        /// <summary>
        /// Only the type has a backing field; ComparisonType is a get-only auto property, so both
        /// are fixed once the constructor returns.
        /// </summary>
        private readonly Type type;

        /// <summary>
        /// Initializes a new instance of the <see cref="ComparisonKey"/> class.
        /// </summary>
        /// <param name="type">Value type.</param>
        /// <param name="comparisonType">Comparison type.</param>
        public ComparisonKey(Type type, ValueComparisonType comparisonType)
        {
            // A null type is rejected here because equality and GetHashCode use Type without a
            // null check.
            if (type == null)
            {
                throw new ArgumentNullException("type");
            }

            this.type = type;
            this.ComparisonType = comparisonType;
        }

        /// <summary>
        /// Gets the value type.
        /// </summary>
        public Type Type
        {
            get
            {
                return this.type;
            }
        }

        /// <summary>
        /// Gets the comparison type.
        /// </summary>
        public ValueComparisonType ComparisonType { get; }

        /// <summary>
        /// Determines whether this key equals another key.
        /// </summary>
        /// <param name="other">Key to compare with.</param>
        /// <returns>True when type and comparison type are the same.</returns>
        public bool Equals(ComparisonKey other)
        {
            // Type objects are compared by reference, which for runtime types means the same type,
            // so two keys match only when both parts match.
            return !ReferenceEquals(other, null) && this.Type == other.Type && this.ComparisonType == other.ComparisonType;
        }

        /// <summary>
        /// Gets the hash code of this key.
        /// </summary>
        /// <returns>Hash code.</returns>
        public override int GetHashCode()
        {
            // XOR keeps equal keys on equal hashes; different keys may collide, for example when
            // the enum value happens to cancel bits of the type hash.
            return this.Type.GetHashCode() ^ (int)this.ComparisonType;
        }

        /// <summary>
        /// Determines whether this key equals another object.
        /// </summary>
        /// <param name="obj">Object to compare with.</param>
        /// <returns>True when the object is an equal key.</returns>
        public override bool Equals(object obj)
        {
            return this.Equals(obj as ComparisonKey);
        }

        /// <summary>
        /// Equality operator.
        /// </summary>
        public static bool operator ==(ComparisonKey left, ComparisonKey right)
        {
            if (ReferenceEquals(left, right))
            {
                return true;
            }

            // Reaching here means the references differ, so a null left operand means the right
            // one is not null and the result is false.
            return !ReferenceEquals(left, null) && left.Equals(right);
        }

        /// <summary>
        /// Inequality operator.
        /// </summary>
        public static bool operator !=(ComparisonKey left, ComparisonKey right)
        {
            return !(left == right);
        }
    }
}
