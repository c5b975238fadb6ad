/*
 * Moves lookup column and parameter lists between the UI model types and matching types in a
 * separately versioned TaskFactory assembly, which is reached only through reflection. The two
 * outgoing methods load that assembly, create a typed List<T> of the target type and copy each
 * property by name. The incoming method accepts either an already-converted model list or any
 * enumerable whose items expose the same property names. The last method seeds model columns from
 * the upstream virtual input columns carried by the UI args.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache
{
    using System.Reflection;
    using System.Collections;
    using System.Linq;
    using System.Collections.Generic;
    using System;
    using System.Collections.ObjectModel;
    using Microsoft.SqlServer.Dts.Runtime.Design;
    using ConnectionManagers.UI.AdvancedLookupCache.Model;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache;

    /// <summary>
    /// Class containing converter methods for migrating the legacy implementation to the new connection manager UI.
    /// </summary>
    public static class Converters
    {
        public static object ConvertAdvancedLookupColumnsToLegacyAdvancedLookupColumns(ObservableCollection<AdvancedLookupColumn> columns)
        {
            // The assembly name joins a prefix with Common.GetVersionNumber(), so it must match
            // the installed versioned assembly; Assembly.Load throws when that assembly is absent,
            // and GetType returns null when the type name is wrong.
            var type = Assembly.Load("ZENMEFEN.TaskFactory" + TaskFactory.Common.GetVersionNumber() +", Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")
                .GetType("ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupColumn");
            // A closed List<T> of the loaded type is built so the returned object is strongly
            // typed for its consumer, while it is filled through the non-generic IList.
            IList list = (IList)Activator.CreateInstance(typeof(List<>).MakeGenericType(type));

            foreach (var column in columns)
            {
                object obj = Activator.CreateInstance(type);
                // Properties are looked up by name on every iteration; a name missing on the
                // target type makes GetProperty return null, and the SetValue call then throws.
                obj.GetType().GetProperty("CodePage").SetValue(obj, column.CodePage, null);
                obj.GetType().GetProperty("DataType").SetValue(obj, column.DataType, null);
                obj.GetType().GetProperty("ID").SetValue(obj, column.ID, null);
                obj.GetType().GetProperty("IndexPosition").SetValue(obj, column.IndexPosition, null);
                obj.GetType().GetProperty("Length").SetValue(obj, column.Length, null);
                obj.GetType().GetProperty("Name").SetValue(obj, column.Name, null);
                obj.GetType().GetProperty("Precision").SetValue(obj, column.Precision, null);
                obj.GetType().GetProperty("Scale").SetValue(obj, column.Scale, null);
                obj.GetType().GetProperty("UseAsInput").SetValue(obj, column.UseAsInput, null);
                obj.GetType().GetProperty("UseAsOutput").SetValue(obj, column.UseAsOutput, null);
                list.Add(obj);
            }
            return list;
        }

        public static object ConvertInputParametersToLegacyInputParameters(ObservableCollection<InputParameter> parameters)
        {
            var type = Assembly.Load("ZENMEFEN.TaskFactory" + TaskFactory.Common.GetVersionNumber() + ", Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")
                .GetType("ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.InputParameter");
            IList list = (IList)Activator.CreateInstance(typeof(List<>).MakeGenericType(type));

            // Rows without a parameter name are dropped; for example, three rows with one blank
            // name produce a list of two.
            foreach (var parameter in parameters.Where(x => !string.IsNullOrEmpty(x.ParameterName)))
            {
                object obj = Activator.CreateInstance(type);
                obj.GetType().GetProperty("ParameterName").SetValue(obj, parameter.ParameterName, null);
                list.Add(obj);
            }
            return list;
        }

        public static List<AdvancedLookupColumn> ConvertColumnsPropertyToAdvancedLookupColumns(object columnsProperty)
        {
            // A list that is already of the model type is returned as the same instance, not a
            // copy.
            List<AdvancedLookupColumn> cols = columnsProperty as List<AdvancedLookupColumn>;
            if (cols != null)
                return cols;

            // Any other value is treated as an enumerable of items carrying the same property
            // names; a null argument gets past the cast and then fails at the foreach.
            IEnumerable cList = (IEnumerable)columnsProperty;
            cols = new List<AdvancedLookupColumn>();

            foreach (object col in cList)
            {
                AdvancedLookupColumn c = new AdvancedLookupColumn();
                c.CodePage = Convert.ToInt32(col.GetType().GetProperty("CodePage").GetValue(col, null));
                // DataType and ID are cast directly, so they must be boxed as that enum and as a
                // Guid, whereas the numeric and text values go through Convert and tolerate other
                // boxed types.
                c.DataType = (ZENMEFEN.TaskFactory.Enums.DataTypeEnum)col.GetType().GetProperty("DataType").GetValue(col, null);
                c.ID = (Guid)col.GetType().GetProperty("ID").GetValue(col, null);
                c.IndexPosition = Convert.ToInt32(col.GetType().GetProperty("IndexPosition").GetValue(col, null));
                c.Length = Convert.ToInt32(col.GetType().GetProperty("Length").GetValue(col, null));
                c.Name = Convert.ToString(col.GetType().GetProperty("Name").GetValue(col, null));
                c.Precision = Convert.ToInt32(col.GetType().GetProperty("Precision").GetValue(col, null));
                c.Scale = Convert.ToInt32(col.GetType().GetProperty("Scale").GetValue(col, null));
                c.UseAsInput = Convert.ToBoolean(col.GetType().GetProperty("UseAsInput").GetValue(col, null));
                c.UseAsOutput = Convert.ToBoolean(col.GetType().GetProperty("UseAsOutput").GetValue(col, null));
                cols.Add(c);
            }

            return cols;
        }

        public static ObservableCollection<AdvancedLookupColumn> ConvertVirtualColumnsToAdvancedLookupColumns(ConnectionManagerUIArgs args)
        {
            List<AdvancedLookupColumn> cols = new List<AdvancedLookupColumn>();

            // Only this subclass can carry columns; any other args, including null, give an empty
            // collection.
            if (args is AdvancedLookupCacheConnectionManagerUIArgs)
            {
                // Columns is null when the args were built with the flag constructor, which also
                // ends in an empty collection.
                IDTSVirtualInputColumnCollection100 virtualColumns = ((dynamic)args).Columns as IDTSVirtualInputColumnCollection100;
                if (virtualColumns != null)
                {
                    foreach (IDTSVirtualInputColumn100 virtualColumn in virtualColumns)
                    {
                        AdvancedLookupColumn column = new AdvancedLookupColumn();
                        column.Name = virtualColumn.Name;
                        column.CodePage = virtualColumn.CodePage;
                        column.DataType = virtualColumn.DataType;
                        // Every seeded column gets IndexPosition 0 and UseAsOutput true, while ID
                        // and UseAsInput keep their defaults.
                        column.IndexPosition = 0;
                        column.Length = virtualColumn.Length;
                        column.Precision = virtualColumn.Precision;
                        column.Scale = virtualColumn.Scale;
                        column.UseAsOutput = true;
                        cols.Add(column);
                    }
                }
            }
            return new ObservableCollection<AdvancedLookupColumn>(cols);
        }
    }
}
