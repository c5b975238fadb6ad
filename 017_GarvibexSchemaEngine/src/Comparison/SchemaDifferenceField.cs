using System.ComponentModel;
using System.Text;
using Garvibex.SchemaEngine.Enumerations;

namespace Garvibex.SchemaEngine.Comparison
{
    /// <summary>
    /// Encapsulates an individual difference (i.e., two fields that don't have the same value)
    /// between two objects from different containers.
    /// </summary>
    public class SchemaDifferenceField
    {
        public SchemaDifferenceField([Localizable(false)] string fieldName, [Localizable(false)] string columnName, string leftValue, string rightValue, FieldDifferenceType fieldType)
		{
			FieldName = fieldName;
			ColumnName = columnName;
			LeftValue = leftValue;
			RightValue = rightValue;
            FieldType = fieldType;
		}

        /// <summary>
        /// Gets the name of the field that is different.
        /// </summary>
        [Localizable(false)]
        public string FieldName { get; private set; }

        /// <summary>
        /// Gets the name of the column that is different.
        /// </summary>
        [Localizable(false)]
        public string ColumnName { get; private set; }

        /// <summary>
        /// Gets the value from the "left" container of the field that is different.
        /// </summary>
        public string LeftValue { get; private set; }

        /// <summary>
        /// Gets the value from the "right" container of the field that is different.
        /// </summary>
        public string RightValue { get; private set; }

        /// <summary>
        /// Gets the type of this field.
        /// </summary>
        public FieldDifferenceType FieldType { get; private set; }

        /// <summary>
        /// Gets a friendly description of the difference.
        /// </summary>
        public override string ToString()
        {
            var sb = new StringBuilder();

            sb.Append(FieldName);
            sb.Append(": ");

            // An empty right value prints only the left value, with no " != " and no truncation.
            if(!string.IsNullOrEmpty(RightValue))
            {
                // Long values are cut to their first 60 characters so the description stays short;
                // a null LeftValue here would throw.
                sb.Append(LeftValue.Length < 60 ? LeftValue : LeftValue.Substring(0, 60));
                sb.Append(" != ");
                sb.Append(RightValue.Length < 60 ? RightValue : RightValue.Substring(0, 60));
            }
            else
                sb.Append(LeftValue);

            return sb.ToString();
        }
    }
}
