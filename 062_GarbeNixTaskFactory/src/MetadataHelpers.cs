/*
 * Provides lookup and creation helpers over SSIS pipeline metadata collections: custom properties,
 * runtime connections, input columns and output columns. Custom property names are matched exactly
 * and case-sensitively, while the column-name lookups ignore case. A missing item comes back as
 * null, as a caller-supplied default or as an empty string rather than as an exception.
 */
using System;
using System.Collections;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory
{

    public static class MetadataHelpers
    {

        public static IDTSCustomProperty100 GetCustomPropertyInCollection(IDTSCustomPropertyCollection100 customPropertyCollection, string customPropertyName)
        {
            // Returns the first property whose Name equals the given name exactly, or null when
            // none matches, which includes an empty collection.
            return customPropertyCollection.Cast<IDTSCustomProperty100>().FirstOrDefault(c => c.Name ==customPropertyName);
        }

        public static T GetCustomPropertyValueInCollection<T>(IDTSCustomPropertyCollection100 CustomPropertyCollection, string customPropertyName, T defaultValueIfNotFound)
        {
            IDTSCustomProperty100 customProperty = GetCustomPropertyInCollection(CustomPropertyCollection, customPropertyName);
            // The stored value goes through Convert.ChangeType, so a stored string "5" read as int
            // gives 5, while a value that cannot be converted throws; the default applies only
            // when the property is absent, not when its value is null or fails to convert.
            return customProperty == null ? defaultValueIfNotFound : (T)Convert.ChangeType(customProperty.Value, typeof(T));
        }

        public static object GetCustomPropertyValueInCollection(IDTSCustomPropertyCollection100 CustomPropertyCollection, string customPropertyName, object defaultValueIfNotFound)
        {
            IDTSCustomProperty100 customProperty = GetCustomPropertyInCollection(CustomPropertyCollection, customPropertyName);
            return customProperty == null ? defaultValueIfNotFound : customProperty.Value;
        }
        /// <summary>
        /// An existing property with the same name is returned unchanged, so a second call
        /// overwrites neither its value nor its description, type converter or expression setting.
        /// </summary>
        public static IDTSCustomProperty100 CreateCustomPropertyInCollection<T>(IDTSCustomPropertyCollection100 customPropertyCollection, string customPropertyName, string description, T defaultValue, string typeConverter, bool supportsExpression)
        {

            IDTSCustomProperty100 customProperty = GetCustomPropertyInCollection(customPropertyCollection, customPropertyName);
            if (customProperty != null) return customProperty;

            customProperty = customPropertyCollection.New();
            customProperty.Name = customPropertyName;
            customProperty.Description = description;
            customProperty.Value = defaultValue;

            if (!string.IsNullOrEmpty(typeConverter))
                customProperty.TypeConverter = typeConverter;

            if (supportsExpression)
                customProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;

            return customProperty;

        }


        public static bool DoesPropertyHaveValue(IDTSCustomProperty100 customProperty)
        {
            if ((customProperty != null) && (customProperty.Value != null))
            {
                // Values that are only whitespace count as empty, so "  " gives false while "0"
                // gives true.
                return customProperty.Value.ToString().Trim().Length > 0;
            }
            return false;
        }

        public static string GetConnectionManagerID(IDTSComponentMetaData100 metaData, string connectionType)
        {
            try
            {
                // Any exception from the indexer, such as a connection name the collection does
                // not hold, is caught and reported as an empty string, the same result as a
                // connection with no manager assigned.
                return !string.IsNullOrEmpty(metaData.RuntimeConnectionCollection[connectionType].ConnectionManagerID)
                    ? metaData.RuntimeConnectionCollection[connectionType].ConnectionManagerID
                    : string.Empty;
            }
            catch
            {
                return string.Empty;
            }
        }


        public static IDTSInputColumn100 GetInputColumnByName(IDTSInputColumnCollection100 inputCollection, string columnName)
        {
            // Walks the collection by hand and disposes the enumerator if it is disposable; the
            // first case-insensitive match wins, so with columns Amount and AMOUNT only the
            // earlier one is returned.
            IEnumerator en = inputCollection.GetEnumerator();

            try
            {
                while (en.MoveNext())
                {
                    IDTSInputColumn100 column = (IDTSInputColumn100)en.Current;

                    if (string.Compare(column.Name, columnName, StringComparison.OrdinalIgnoreCase) == 0)
                        return column;


                }
            }
            finally
            {
                IDisposable disposable = en as IDisposable;
                if (disposable != null)
                    disposable.Dispose();
            }
            return null;
        }

        public static IDTSInputColumn100 GetInputColumnByLineageId(IDTSInputColumnCollection100 inputCollection, int lineageId)
        {
            return inputCollection.Cast<IDTSInputColumn100>().FirstOrDefault(c => c.LineageID == lineageId);
        }
        public static IDTSOutputColumn100 GetOutputColumnByName(IDTSOutputColumnCollection100 inputCollection, string columnName)
        {
            IEnumerator en = inputCollection.GetEnumerator();

            try
            {
                while (en.MoveNext())
                {
                    IDTSOutputColumn100 column = (IDTSOutputColumn100)en.Current;

                    if (string.Compare(column.Name, columnName, StringComparison.OrdinalIgnoreCase) == 0)
                        return column;



                }
            }
            finally
            {
                IDisposable disposable = en as IDisposable;
                if (disposable != null)
                    disposable.Dispose();
            }
            return null;
        }
        public static IDTSOutputColumn100 GetOutputColumnById(IDTSOutputColumnCollection100 collection, int id)
        {
            // Matches on ID, unlike GetInputColumnByLineageId, which matches on LineageID; returns
            // null when no column has that id.
            return collection.Cast<IDTSOutputColumn100>().FirstOrDefault(t => t.ID == id);
        }


    }

}
