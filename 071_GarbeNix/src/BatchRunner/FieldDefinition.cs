namespace BatchRunner
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;

    /// <summary>
    /// Turns a result column name into the names used for generated fields: the public name, an
    /// underscore-prefixed private name and a matching null-flag name.
    /// </summary>
    internal class FieldDefinition
    {
        private Type fieldType;
        private string publicFieldName;

        /// <summary>
        /// Initializes a new instance of the <see cref="FieldDefinition"/> class.
        /// </summary>
        /// <param name="fieldName">Name of the field.</param>
        /// <param name="fieldOrdinal">The field ordinal.</param>
        /// <param name="fieldType">Type of the field.</param>
        public FieldDefinition(string fieldName, int fieldOrdinal, Type fieldType)
        {
            // Spaces become underscores, so "Order Date" becomes "Order_Date". The name must not
            // be null. Duplicate names are not made unique here.
            this.PublicFieldName = fieldName.Replace(" ", "_");
            if (this.PublicFieldName.Length == 0)
            {
                // An empty name falls back to the column position, so ordinal 3 gives
                // "UnnamedField3".
                this.PublicFieldName = "UnnamedField" + fieldOrdinal.ToString(CultureInfo.InvariantCulture);
            }

            this.FieldType = fieldType;
        }

        /// <summary>
        /// Gets the type of the field.
        /// </summary>
        /// <value>The type of the field.</value>
        public Type FieldType
        {
            get
            {
                return this.fieldType;
            }

            private set
            {
                this.fieldType = value;
            }
        }

        /// <summary>
        /// Gets the internal field name.
        /// </summary>
        /// <value>The internal field name.</value>
        [SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "Round tripping not needed here.")]
        public string PrivateFieldName
        {
            get
            {
                // Lower case (invariant culture) the first letter to get the internal name
                if (this.PublicFieldName.Length > 0)
                {
                    // "Order_Date" becomes "_order_Date". Only the first letter is lowered, using
                    // the invariant culture.
                    return "_" + this.PublicFieldName.Substring(0, 1).ToLowerInvariant() + this.PublicFieldName.Substring(1);
                }

                // Only an empty name ends up here; a one-character name such as "X" gives "_x".
                return "_unknownField";
            }
        }

        /// <summary>
        /// Gets the internal name of the field is null field.
        /// </summary>
        /// <value>Name of the internal IsField null.</value>
        public string IsNullFieldName
        {
            get
            {
                // "Order_Date" gives "_order_DateIsNull", which always follows the private name.
                return this.PrivateFieldName + "IsNull";
            }
        }

        /// <summary>
        /// Gets the name of the public field.
        /// </summary>
        /// <value>The name of the public field.</value>
        public string PublicFieldName
        {
            get
            {
                return this.publicFieldName;
            }

            private set
            {
                this.publicFieldName = value;
            }
        }
    }
}
