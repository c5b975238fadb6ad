using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.Types;

namespace App.Validation
{
    /// <summary>
    /// Rules for deciding whether two column CLR types can be compared and which of the pair both
    /// values should be treated as. Types absent from the table are compatible only with
    /// themselves.
    /// </summary>
    static class TypeCompatibilityRules
    {
        // A note on building this list from Microsoft's MS-TDS spec. The spec document for SQL Server 2008 R2
        // is cross referencing the types of the send by the type of the column instead of the other way around.
        // The document also is confusing as SEND for one type is not the parameter array name, but the actual byte size.
        //
        // This data structure tries to fix that and to be inclusive of the extended types - We convert :
        //
        // TYPE   WIDTH [SEND]
        //   A      > B
        //   A      > C
        //
        // ...into
        //
        //   B      : A
        //   C      : A
        //
        private static readonly IReadOnlyDictionary<Type, HashSet<Type>> CompatibleTypes = new Dictionary<Type, HashSet<Type>>
        {
            { typeof(Boolean), new HashSet<Type> 
                { 
                    typeof(Boolean), 
                    // bit > boolean            [boolean]
                    // bit > boolean?           [boolean?]
                }
            },
            { typeof(Byte), new HashSet<Type> 
                { 
                    typeof(Byte),
                    typeof(Char),
                    typeof(Boolean),           
                    // byte > boolean           [boolean]
                    // byte > boolean?          [boolean?]
                    // byte > byte              [byte]
                    // byte > byte?             [byte?]
                    // byte > char              [char]
                    // byte > char?             [char?]
                }
            },
            { typeof(Byte[]), new HashSet<Type>
                { 
                    typeof(Byte[]),            // binary/varbinary/image > binary/varbinary/image : [binary[]]
                    // image > binary[]
                }
            },
            { typeof(Char), new HashSet<Type>
                { 
                    typeof(Byte), 
                    typeof(Char),
                    typeof(Boolean),           // char > boolean           [boolean]
                    // char > boolean?          [boolean?]
                    // char > byte              [byte]
                    // char > byte?             [byte?]
                    // char > char              [char]
                    // char > char?             [char?]
                }
            },
            { typeof(DateTime), new HashSet<Type> 
                { 
                    // datetime > datetime      [System.DateTime]
                    typeof(DateTime),
                }
            },
            { typeof(Decimal), new HashSet<Type>
                { 
                    typeof(Decimal),
                    typeof(Byte),
                    typeof(Boolean),
                    typeof(Char),
                    typeof(Double),
                    typeof(Int16),
                    typeof(Int32),
                    typeof(Int64),
                    typeof(float),
                    // numeric > decimal        [decimal] 
                    // numeric > decimal?       [decimal?]
                    // numeric > double         [double]
                    // numeric > double?        [double?]
                    // numeric > char           [char]
                    // numeric > char?          [char?]
                    // numeric > int16          [short]
                    // numeric > int16?         [short?]
                    // numeric > int32          [int]
                    // numeric > int32?         [int?]
                    // numeric > int64          [long]
                    // numeric > int64?         [long?]
                    // numeric > single         [float]
                    // numeric > single?        [float?]
                    // numeric > byte           [byte]
                    // numeric > byte?          [byte?]
                    // numeric > boolean        [boolean]
                    // numeric > boolean?       [boolean?]
                }
            },
            { typeof(Double), new HashSet<Type>
                { 
                    typeof(Byte),
                    typeof(Boolean),
                    typeof(Char),
                    typeof(Double),
                    typeof(float),
                    typeof(Int16),
                    typeof(Int32),
                    typeof(Int64),
                    // numeric(15:6) > char            [char]
                    // numeric(19:6) > byte            [byte]
                    // numeric(38:6) > boolean         [boolean]
                    // float > double                  [double]
                    // float > double?                 [double?]
                    // real > float                    [single]
                    // real > float?                   [single?]
                    // float > char                    [char]
                    // float > char?                   [char?]
                    // float > single                  [single]
                    // float > single?                 [single?]
                    // float > int16                   [short]
                    // float > int16?                  [short?]
                    // float > int32                   [int]
                    // float > int32?                  [int?]
                    // float > int64                   [long]
                    // float > int64?                  [long?]
                    // real > char                     [character]
                    // real > char?                    [character?]
                    // float > byte                    [byte]
                    // float > byte?                   [byte?]
                    // float > boolean                 [boolean]
                    // float > boolean?                [boolean?]
                    // real > double                   [double]
                    // real > double?                  [double?]
                }
            },
            { typeof(float), new HashSet<Type> 
                { 
                    typeof(float),
                    typeof(Boolean),
                    // real > boolean           [boolean]
                    // real > boolean?          [boolean?]
                    // real > single            [float]
                    // real > single?           [float?]
                }
            },
            { typeof(Guid), new HashSet<Type> 
                { 
                    typeof(Guid),
                    // uniqueidentifier > uniqueidentifier      [guid]
                }
            },
            { typeof(Int32), new HashSet<Type> 
                { 
                    typeof(Byte),
                    typeof(Boolean),
                    typeof(Char),
                    typeof(Int16),
                    typeof(Int32),
                    // int > char               [char]
                    // int > char?              [char?]
                    // int > int16              [short]
                    // int > int16?             [short?]
                    // int > int32              [int]
                    // int > int32?             [int?]
                    // int > byte               [byte]
                    // int > byte?              [byte?]
                    // int > boolean            [boolean]
                    // int > boolean?           [boolean?]
                }
            },
            { typeof(Int64), new HashSet<Type> 
                { 
                    typeof(Byte),
                    typeof(Boolean),
                    typeof(Char),
                    typeof(Int16),
                    typeof(Int32),
                    typeof(Int64),  
                    // bigint > char            [char]
                    // bigint > char?           [char?]
                    // bigint > int16           [short]
                    // bigint > int16?          [short?]
                    // bigint > int32           [int]
                    // bigint > int32?          [int?]
                    // bigint > int64           [long]
                    // bigint > int64?          [long?]
                    // bigint > byte            [byte]
                    // bigint > byte?           [byte?]
                    // bigint > boolean         [boolean]
                    // bigint > boolean?        [boolean?]
                }
            },
            { typeof(Int16), new HashSet<Type> 
                { 
                    typeof(Byte),
                    typeof(Boolean),
                    typeof(Char),
                    typeof(Int16),
                    // smallint > char          [char]
                    // smallint > char?         [char?]
                    // smallint > int16         [short]
                    // smallint > int16?        [short?]
                    // smallint > byte          [byte]
                    // smallint > byte?         [byte?]
                    // smallint > bit           [boolean]
                    // smallint > bit?          [boolean?]
                }
            },
            { typeof(String), new HashSet<Type> 
                { 
                    // ntext|nvarchar|text|varchar|char|nchar > ntext|nvarchar|text|varchar|char|nchar     [string]
                    // ntext > xml
                    // char > uniqueidentifier
                    typeof(String),
                }
            },
            { typeof(SqlGeography), new HashSet<Type> 
                { 
                    // geography > geography                    [geography]
                    typeof(SqlGeography),
                }
            },
            { typeof(SqlGeometry), new HashSet<Type> 
                { 
                    // geometry > geometry                      [geometry]
                    typeof(SqlGeometry),
                }
            },
            { typeof(SqlHierarchyId), new HashSet<Type> 
                { 
                    // hierarchyid > hierarchyid                [hierarchyid]
                    typeof(SqlHierarchyId),
                }
            },
            { typeof(TimeSpan), new HashSet<Type> 
                { 
                    // time > time                              [System.Data.SqlTypes.SqlDateTime]
                    typeof(TimeSpan),
                }
            },
        };

        /// <summary>
        /// Returns the type to compare both sides as, or null when neither type lists the other.
        /// The table is not symmetric, so both directions are tried, and the left side wins when
        /// both would match. For example, Int32 and Int16 give Int32 because Int32's set contains
        /// Int16, and Int16 and Int64 give Int64 through the second lookup. Boolean and Byte give
        /// Byte, since Boolean's set holds only itself. A type with no entry, such as Single paired
        /// with Int32, falls through to the second lookup, which finds Single in Int32's set only
        /// if it is listed there; it is not, so the result is null.
        /// </summary>
        public static Type FindCompatibleType(Type left, Type right)
        {
            // Identical types need no lookup. This also covers types that have no table entry,
            // such as UInt16 paired with itself.
            if (left == right)
            {
                return left;
            }

            HashSet<Type> left2rightCompatibleTypes;
            // A set keyed by left means right's values can be read as left, so left is the wider
            // type.
            if (CompatibleTypes.TryGetValue(left, out left2rightCompatibleTypes))
            {
                if (left2rightCompatibleTypes.Contains(right))
                {
                    return left;
                }
            }

            // The out variable is reused here, and after this call it holds right's set, not
            // left's.
            if (CompatibleTypes.TryGetValue(right, out left2rightCompatibleTypes))
            {
                if (left2rightCompatibleTypes.Contains(left))
                {
                    return right;
                }
            }

            // Null means the columns cannot be compared, so callers must check for it before using
            // the result.
            return null;
        }
    }
}
