namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;

    /// <summary>
    /// A singleton representation of other types of primitives that are compatible and their casting type
    /// 
    /// For example, source type of bool has a compatible target column type of char and the cast is safe.
    /// </summary>
    [Localizable(false)]
    public sealed class TypeCompatibilityMap
    {
        /// <summary>
        /// Working synchronization slot to prevent multiple reads at once
        /// </summary>
        private static readonly object LockObject = new object();

        /// <summary>
        /// Created eagerly at type load, so the map is complete before any read.
        /// </summary>
        private static readonly TypeCompatibilityMap InstanceHolder = new TypeCompatibilityMap();

        #region Constants
        private const string Byte = "byte";
        private const string Boolean = "boolean";
        private const string Char = "char";
        private const string DateTime = "datetime";
        private const string String = "string";
        private const string Decimal = "decimal";
        private const string Double = "double";
        private const string Int16 = "int16";
        private const string Int32 = "int32";
        private const string Int64 = "int64";
        private const string SByte = "sbyte";
        private const string Single = "single";
        private const string UInt32 = "uint32";
        private const string UInt64 = "uint64";
        private const string UInt16 = "uint16";
        #endregion

        private readonly Dictionary<string, List<string>>
            _typeMap = new Dictionary<string, List<string>>();

        #region Construction
        /// <summary>
        /// Priveleged ctor to disallow external instantiation
        /// </summary>
        private TypeCompatibilityMap()
        {
            InitialiseTypeMap();
        }
        #endregion

        #region Properties
        /// <summary>
        /// The instance of this singleton type.
        /// </summary>
        public static TypeCompatibilityMap Instance
        {
            // The lock guards only reading the reference. The map is filled once in the
            // constructor and never changed after.
            get
            {
                // ReSharper disable InconsistentlySynchronizedField
                lock (LockObject)
                {
                    return InstanceHolder;
                }
                // ReSharper restore InconsistentlySynchronizedField
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Delegating method to check whether a source and target type are compatible. It is not guaranteed 
        /// that querying this method in the order (source to target) will return the same results as (target to source) !
        /// </summary>
        /// <param name="sourceTypeName">The source column</param>
        /// <param name="targetTypeName">The target column</param>
        /// <returns>true if source and target types are compatible</returns>
        public bool TypesAreCompatible(string sourceTypeName, string targetTypeName)
        {
            if (sourceTypeName == null)
            {
                throw new ArgumentNullException("sourceTypeName");
            }

            if (targetTypeName == null)
            {
                throw new ArgumentNullException("targetTypeName");
            }

            // Identical names are compatible even when the map has no entry for them.
            if (sourceTypeName.Equals(targetTypeName, StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }

            // Map keys are lowercase constants, so the source name is lowered for the lookup and
            // the target is matched ignoring case.
            var key = sourceTypeName.ToLowerInvariant();
            List<string> compatibleTypes;
            return _typeMap.TryGetValue(key, out compatibleTypes) &&
                   compatibleTypes.Any(compatibleTypeName => targetTypeName.Equals(compatibleTypeName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Creates the type compatibility dictionary from the
        /// type lists defined here
        /// </summary>
        private void InitialiseTypeMap()
        {
            // Each key maps to its own list, so the lists are never shared between entries. A type
            // is left out of its own list because equal names are handled before the lookup.
            var numericTypes = new List<string> {Byte, Decimal, Double, Int16, Int32, Int64, SByte, Single, UInt32, UInt64, UInt16};
            _typeMap.Add(Boolean, numericTypes);
            numericTypes = new List<string> {Boolean, Char, Decimal, Double, Int16, Int32, Int64, SByte, Single, UInt32, UInt64, UInt16};
            _typeMap.Add(Byte, numericTypes);
            numericTypes = new List<string> {Byte, Int16, Int32, Int64, SByte, UInt32, UInt64, UInt16};
            _typeMap.Add(Char, numericTypes);
            numericTypes = new List<string>();
            // DateTime accepts no other type as target, but string lists datetime, so only the
            // string-to-datetime direction is compatible.
            _typeMap.Add(DateTime, numericTypes);
            numericTypes = new List<string> { Boolean, Byte, Decimal, Double, Int16, Int32, Int64, SByte, Single, UInt32, UInt64, UInt16 };
            _typeMap.Add(Decimal, numericTypes);
            numericTypes = new List<string> { Boolean, Byte, Decimal, Int16, Int32, Int64, SByte, Single, UInt16, UInt32, UInt64 };
            _typeMap.Add(Double, numericTypes);
            numericTypes = new List<string> { Boolean, Byte, Char, Decimal, Double, Int32, Int64, SByte, Single, UInt16, UInt32, UInt64 };
            _typeMap.Add(Int16, numericTypes);
            numericTypes = new List<string> { Boolean, Byte, Char, Decimal, Double, Int16, Int64, SByte, Single, UInt16, UInt32, UInt64 };
            _typeMap.Add(Int32, numericTypes);
            numericTypes = new List<string> { Boolean, Byte, Char, Decimal, Double, Int16, Int32, SByte, Single, UInt16, UInt32, UInt64 };
            _typeMap.Add(Int64, numericTypes);
            numericTypes = new List<string> { Boolean, Byte, Char, Decimal, Double, Int16, Int32, SByte, Single, UInt16, UInt32, UInt64 };
            _typeMap.Add(SByte, numericTypes);
            numericTypes = new List<string> { Boolean, Byte, Decimal, Double, Int16, Int32, SByte, Single, UInt16, UInt32, UInt64 };
            _typeMap.Add(Single, numericTypes);
            numericTypes = new List<string> { Boolean, Byte, Char, DateTime, Decimal, Double, Int16, Int32, SByte, Single, UInt16, UInt32, UInt64 };
            _typeMap.Add(String, numericTypes);
            numericTypes = new List<string> { Boolean, Byte, Char, Decimal, Double, Int16, Int32, SByte, Single, UInt16, UInt64 };
            _typeMap.Add(UInt32, numericTypes);
            numericTypes = new List<string> { Boolean, Byte, Char, Decimal, Double, Int16, Int32, SByte, Single, UInt32, UInt64 };
            _typeMap.Add(UInt16, numericTypes);
            numericTypes = new List<string> { Boolean, Byte, Char, Decimal, Double, Int16, Int32, SByte, Single, UInt32, UInt16 };
            _typeMap.Add(UInt64, numericTypes);
        }
        #endregion
    }
}
