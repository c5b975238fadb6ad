namespace GarbeNix.Common.Sql.TabularData
{
    using System;
    using System.IO;
    using System.Linq;
    using System.Runtime.Serialization.Json;
    using System.Text;

    /// <summary>
    /// Helper class for TabularData* classes.
    /// </summary>
    public static class TabularDataTypeHelper
    {
        /// <summary>
        /// The string values that represent null
        /// </summary>
        private static readonly string[] RepresentsNullValues =
            {
                "null",
                "none",
                "nil",
                "nan",
                string.Empty
            };

        #region Methods

        /// <summary>
        /// Deserializes the object.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="json">The json.</param>
        /// <returns> The deserialized object or null if unable to be deserialized</returns>
        /// <exception cref="System.ArgumentNullException">json</exception>
        public static T DeserializeObject<T>(string json)
        {
            // Whitespace-only input counts as missing, so "   " throws ArgumentNullException, just
            // as null does.
            if (string.IsNullOrWhiteSpace(json))
            {
                throw new ArgumentNullException("json");
            }

            var serializer = new DataContractJsonSerializer(typeof(T));

            // The JSON text is always read as UTF-8, independent of any reader's encoding.
            using (var stream = new MemoryStream(Encoding.UTF8.GetBytes(json)))
            {
                return (T)serializer.ReadObject(stream);
            }
        }

        /// <summary>
        /// Gets the type of the field.
        /// </summary>
        /// <param name="field">The field.</param>
        /// <returns> The value of type Type</returns>
        /// <exception cref="System.ArgumentNullException">field</exception>
        public static Type GetFieldType(TabularDataField field)
        {
            if (field == null)
            {
                throw new ArgumentNullException("field");
            }

            // Matching is exact and case-sensitive, so "Integer" or "INTEGER" falls through to
            // object.
            switch (field.TypeName)
            {
                case "boolean":
                    {
                        return typeof(bool);
                    }

                // All three names map to DateTime. A time-only value such as "10:30" converts with
                // the current date filled in.
                case "date":
                case "time":
                case "datetime":
                    {
                        return typeof(DateTime);
                    }
                // "number" maps to double, so values needing more precision than a double lose
                // exactness.
                case "number":
                    {
                        return typeof(double);
                    }
                case "string":
                    {
                        return typeof(string);
                    }
                case "integer":
                    {
                        return typeof(int);
                    }
            }

            // An unmatched or null type name gives object.
            return typeof(object);
        }

        /// <summary>
        /// Represents the null.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns> The value of type Boolean</returns>
        public static bool RepresentsNull(string value)
        {
            // Matches ignore case, so "NaN", "NULL" and "Nil" are all null markers. A
            // whitespace-only value such as " " is not one.
            return string.IsNullOrEmpty(value) || RepresentsNullValues.Any(x => x.Equals(value, StringComparison.OrdinalIgnoreCase));
        }

        #endregion Methods
    }
}
