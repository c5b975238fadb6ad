using System;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory
{
	/// <summary>
	/// Class containing helpful methods for working with Pipeline metadata
	/// </summary>
	public static class MetadataHelpers
    {
        /// <summary>
        /// Finds a custom property by exact, case-sensitive name match; returns null when none
        /// matches. With duplicate names the first one in collection order wins.
        /// </summary>
        public static IDTSCustomProperty100 GetCustomPropertyInCollection(IDTSCustomPropertyCollection100 customPropertyCollection, string customPropertyName)
        {
            var prop = customPropertyCollection.Cast<IDTSCustomProperty100>().FirstOrDefault(p => p.Name == customPropertyName);
            return prop;
        }

        public static T GetCustomPropertyValueInCollection<T>(IDTSCustomPropertyCollection100 CustomPropertyCollection, string customPropertyName, T defaultValueIfNotFound)
        {
            var customProperty = GetCustomPropertyInCollection(CustomPropertyCollection, customPropertyName);

            if (customProperty == null) return defaultValueIfNotFound;

            // Convert.ChangeType throws if the stored value cannot become T (for example a
            // non-numeric string read as int), and a null value fails for value types; only a
            // missing property falls back to the default.
            var value = Convert.ChangeType(customProperty.Value, typeof(T));

            return (T)value;
        }

        /// <summary>
        /// Untyped overload: returns the stored value as is, without conversion, so callers must
        /// cast it themselves.
        /// </summary>
        public static object GetCustomPropertyValueInCollection(IDTSCustomPropertyCollection100 CustomPropertyCollection, string customPropertyName, object defaultValueIfNotFound)
        {
            var customProperty = GetCustomPropertyInCollection(CustomPropertyCollection, customPropertyName);

            if (customProperty == null) return defaultValueIfNotFound;

            return customProperty.Value;
        }

        /// <summary>
        /// Given a collection of entries this added the custom entry if it is not found
        /// </summary>
        /// <param name="customPropertyCollection"></param>
        /// <param name="customPropertyName"></param>
        /// <param name="description"></param>
        /// <param name="defaultValue"></param>
        /// <returns></returns>
        public static IDTSCustomProperty100 CreateCustomPropertyInCollection<T>(IDTSCustomPropertyCollection100 customPropertyCollection, string customPropertyName, string description, T defaultValue, string typeConverter, bool supportsExpression)
        {
            // Creation is idempotent: an existing property is returned unchanged, so its
            // description, value, converter and expression setting are not overwritten by the
            // arguments.
            var customProperty = GetCustomPropertyInCollection(customPropertyCollection, customPropertyName);

            //existing
            if (customProperty != null) return customProperty;

            //it's new lets set it all up
            var newCustomProperty = customPropertyCollection.New();
            newCustomProperty.Name = customPropertyName;
            newCustomProperty.Description = description;
            newCustomProperty.Value = defaultValue;

            if (!string.IsNullOrEmpty(typeConverter))
            {
                newCustomProperty.TypeConverter = typeConverter;
            }

            if (supportsExpression)
            {
                // CPET_NOTIFY lets the property's value be set from an expression.
                newCustomProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;
            }

            return newCustomProperty;
        }


        /// <summary>
        /// Safe check to see if a property is set
        /// </summary>
        /// <param name="customProperty"></param>
        /// <returns></returns>
        public static bool DoesPropertyHaveValue(IDTSCustomProperty100 customProperty)
        {
            if (customProperty == null) return false;
            if (customProperty.Value == null) return false;

            // A value that is only whitespace counts as not set.
            return customProperty.Value.ToString().Trim().Length > 0;
        }

        /// <summary>
        /// Simple means of obtaining the connection manager ID from a specific connection type using design-time meta data
        /// </summary>
        /// <param name="metaData"></param>
        /// <param name="connectionType">IDTSRuntimeConnection100.ConnectionType</param>
        /// <returns></returns>
        public static string GetConnectionManagerID(IDTSComponentMetaData100 metaData, string connectionType)
        {
            // The indexer throws when no runtime connection has this key; that case and an empty
            // ID both give an empty string, so callers test for empty rather than catch.
            try
            {
                if (!string.IsNullOrEmpty(metaData.RuntimeConnectionCollection[connectionType].ConnectionManagerID))
                {
                    return metaData.RuntimeConnectionCollection[connectionType].ConnectionManagerID;
                }

                return string.Empty;
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Loads an input column by name
        /// </summary>
        /// <param name="inputCollection"></param>
        /// <param name="columnName"></param>
        /// <returns></returns>
        public static IDTSInputColumn100 GetInputColumnByName(IDTSInputColumnCollection100 inputCollection, string columnName)
        {
            // Name lookups here are case-insensitive, unlike the custom property lookup, which is
            // case-sensitive.
            foreach (IDTSInputColumn100 column in inputCollection)
            {
                if(string.Compare(column.Name, columnName, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    return column;
                }
            }
            return null;
        }

        /// <summary>
        /// Loads an input column by lineage ID
        /// </summary>
        /// <param name="inputCollection"></param>
        /// <param name="lineageId"></param>
        /// <returns></returns>
        public static IDTSInputColumn100 GetInputColumnByLineageId(IDTSInputColumnCollection100 inputCollection, int lineageId)
        {
            // Returns null when no input column carries this lineage ID.
            var column = inputCollection.Cast<IDTSInputColumn100>().FirstOrDefault(c => c.LineageID == lineageId);

            return column;
        }

        /// <summary>
        /// Loads an output column by name
        /// </summary>
        /// <param name="inputCollection"></param>
        /// <param name="columnName"></param>
        /// <returns></returns>
        public static IDTSOutputColumn100 GetOutputColumnByName(IDTSOutputColumnCollection100 inputCollection, string columnName)
        {
            foreach (IDTSOutputColumn100 column in inputCollection)
            {
                if(string.Compare(column.Name, columnName, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    return column;
                }
            }
            return null;
        }

        public static IDTSOutputColumn100 GetOutputColumnById(IDTSOutputColumnCollection100 collection, int id)
        {
            // Matches on the column ID, not the lineage ID; returns null when none matches.
            var column = collection.Cast<IDTSOutputColumn100>().FirstOrDefault(c => c.ID == id);

            return column;
        }
    }

    /// <summary>
    /// Raised with a message describing a column whose type does not fit what the component
    /// expects.
    /// </summary>
    public class UnexpectedColumnTypeException : Exception
    {
        public UnexpectedColumnTypeException(string message) : base(message)
        {
        }
        
    }
}
