/*
 * Turns an enum value into SQL text. Reflection finds the field of the value's member name, and a
 * SqlAttribute on that field supplies the text through its Description.
 */
namespace GarbeNix.Common.Sql.Helper
{
    using System;
    using System.Reflection;
    using GarbeNix.Common.Sql.Attributes;

    /// <summary>
    /// Provides helper methods for enum
    /// </summary>
    public static class EnumExtensions
    {
        /// <summary>
        /// Gets the SQL.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>String value</returns>
        /// <exception cref="ArgumentNullException">Value is null.</exception>
        public static string GetSql(this Enum value)
        {
            if (value==null)
            {
                throw new ArgumentNullException("value");
            }

            string result = value.ToString();
            // Only attributes declared directly on the field are fetched, and of these only the
            // first is used.
            object[] attr = value.GetType().GetField(result).GetCustomAttributes(typeof(SqlAttribute), false);
            if (attr.Length > 0)
            {
                SqlAttribute op = attr[0] as SqlAttribute;
                if (op != null)
                {
                    result = op.Description;
                }
            }
            else
            {
                // With no attribute, the member name is upper-cased culture-independently, so a
                // member named OrderBy gives "ORDERBY".
                result = result.ToUpperInvariant();
            }

            return result;
        }
    }
}
