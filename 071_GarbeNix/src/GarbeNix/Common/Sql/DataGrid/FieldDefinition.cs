/*
 * Turns a result column's name, ordinal and type into identifier-style names: a public name, an
 * underscore-prefixed private name with a lowercased first letter, and a null-flag name derived
 * from the private one.
 */
using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Globalization;

namespace GarbeNix.Common.Sql.DataGrid
{
    using Microsoft.CSharp;

    internal class FieldDefinition
    {
        public FieldDefinition(string fieldName, int fieldOrdinal, Type fieldType)
        {
            // Only spaces are replaced, so "Order Date" becomes "Order_Date"; a null name throws
            // here.
            PublicFieldName = fieldName.Replace(" ", "_");
            if (PublicFieldName.Length == 0)
            {
                // Ordinal 3 with an empty name gives "UnnamedField3", so the public name is never
                // empty.
                PublicFieldName = "UnnamedField" + fieldOrdinal.ToString(CultureInfo.InvariantCulture);
            }
            FieldType = fieldType;
        }

        public string PublicFieldName { get; private set; }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification="Round tripping not needed here.")]
        public string PrivateFieldName
        {
            get
            {
                // An empty name falls back to "_unknownField". The constructor never leaves the
                // name empty.
                if (PublicFieldName.Length > 0)
                {
                    return "_" + PublicFieldName.Substring(0, 1).ToLowerInvariant() + PublicFieldName.Substring(1);
                }
                else
                {
                    return "_unknownField";
                }
            }
        }

        public string NullFieldName
        {
            get
            {
                // For "Order_Date" this yields "_order_DateIsNull".
                return PrivateFieldName + "IsNull";
            }
        }

        public Type FieldType { get; private set; }
    }
}
