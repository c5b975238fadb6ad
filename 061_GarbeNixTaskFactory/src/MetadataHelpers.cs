/*
 * Static helpers for SSIS pipeline component metadata. Custom properties can be looked up by name,
 * read with a fallback default, or created only when none of that name exists. Input and output
 * columns can be found by case-insensitive name, by lineage ID or by ID. Both value readers and
 * the creator go through GetCustomPropertyInCollection, so a missing property gives a default or a
 * new entry. No helper keeps state; each works only on the collection it is passed.
 */
using System;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory
{
    public static class MetadataHelpers
    {
        public static IDTSCustomProperty100 GetCustomPropertyInCollection(
            IDTSCustomPropertyCollection100 customPropertyCollection,
            string customPropertyName)
        {
            // The name match uses ==, so it is ordinal and case-sensitive, unlike the column-name
            // lookups below; the first match wins, and null comes back when nothing matches.
            return (from c in customPropertyCollection.Cast<IDTSCustomProperty100>() where c.Name == customPropertyName select c).
                FirstOrDefault();
        }
        public static T GetCustomPropertyValueInCollection<T>(
            IDTSCustomPropertyCollection100 CustomPropertyCollection,
            string customPropertyName,
            T defaultValueIfNotFound)
        {
            var prop = GetCustomPropertyInCollection(CustomPropertyCollection, customPropertyName);
            if (prop == null)
            {
                return defaultValueIfNotFound;
            }
            // Convert.ChangeType coerces the stored object; for example, a stored "5" read with T
            // = int gives 5. The default covers only a missing property, not a value that fails to
            // convert.
            return (T)Convert.ChangeType(prop.Value, typeof(T));
        }

        /// <summary>
        /// Untyped variant that returns the raw stored object without conversion, or the default
        /// when the property is absent.
        /// </summary>
        public static object GetCustomPropertyValueInCollection(
            IDTSCustomPropertyCollection100 CustomPropertyCollection,
            string customPropertyName,
            object defaultValueIfNotFound)
        {
            var prop = GetCustomPropertyInCollection(CustomPropertyCollection, customPropertyName);
            if (prop == null)
            {
                return defaultValueIfNotFound;
            }
            return prop.Value;
        }

        public static IDTSCustomProperty100 CreateCustomPropertyInCollection<T>(
            IDTSCustomPropertyCollection100 customPropertyCollection,
            string customPropertyName,
            string description,
            T defaultValue,
            string typeConverter,
            bool supportsExpression)
        {
            // An existing property with this name is returned unchanged, so the description,
            // default, converter and expression flag passed here are ignored for it.
            var prop = GetCustomPropertyInCollection(customPropertyCollection, customPropertyName);
            if (prop != null)
            {
                return prop;
            }

            prop = customPropertyCollection.New();
            prop.Name = customPropertyName;
            prop.Description = description;
            prop.Value = defaultValue;
            
            // A null or empty converter name leaves TypeConverter as the new property was created.
            if (!string.IsNullOrEmpty(typeConverter))
            {
                prop.TypeConverter = typeConverter;
            }

            if (supportsExpression)
            {
                // CPET_NOTIFY lets the property be set through a property expression.
                prop.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;
            } 
            return prop;
        }

        /// <summary>
        /// True only for a non-null property whose value, as text, has non-whitespace content; for
        /// example, "  " gives false, and 0 gives true because "0" has length 1.
        /// </summary>
        public static bool DoesPropertyHaveValue(IDTSCustomProperty100 customProperty)
        {
            if(customProperty != null)
            {
                if (customProperty.Value != null)
                {
                    return customProperty.Value.ToString().Trim().Length > 0;
                }
            }
            return false;
        }

        public static string GetConnectionManagerID(IDTSComponentMetaData100 metaData, string connectionType)
        {
            // An ID that is null or empty comes back as an empty string, and so does any exception
            // from the lookup, so callers only need to test for empty.
            try
            {
                return string.IsNullOrEmpty(metaData.RuntimeConnectionCollection[connectionType].ConnectionManagerID) ?
                    string.Empty : 
                    metaData.RuntimeConnectionCollection[connectionType].ConnectionManagerID;
            }
            catch
            {
                return string.Empty;
            }
        }

        public static IDTSInputColumn100 GetInputColumnByName(
            IDTSInputColumnCollection100 inputCollection,
            string columnName)
        {

            // Linear scan with an ordinal, case-insensitive name comparison that returns the first
            // match or null.
            foreach (IDTSInputColumn100 col in inputCollection)
            {
                if(string.Compare(col.Name, columnName, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    return col;
                }
            }
            return null;
        }

        public static IDTSInputColumn100 GetInputColumnByLineageId(
            IDTSInputColumnCollection100 inputCollection,
            int lineageId)
        {
            // Matches LineageID exactly and returns null when no input column carries it.
            return (from c in inputCollection.Cast<IDTSInputColumn100>() where c.LineageID == lineageId select c).FirstOrDefault();
        }
 
        public static IDTSOutputColumn100 GetOutputColumnByName(
            IDTSOutputColumnCollection100 inputCollection, 
            string columnName)
        {

            // The same case-insensitive, first-match scan as GetInputColumnByName, run over output
            // columns.
            foreach (IDTSOutputColumn100 col in inputCollection)
            {
                if (string.Compare(col.Name, columnName, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    return col;
                }
            }
            return null;
        }

        public static IDTSOutputColumn100 GetOutputColumnById(
            IDTSOutputColumnCollection100 collection,
            int id)
        {
            // Matches the column's ID, not its LineageID, and returns null when no column has it.
            return (from c in collection.Cast<IDTSOutputColumn100>() where c.ID == id select c).FirstOrDefault();
        }
    }
}
