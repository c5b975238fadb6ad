/*
 * Converts lookup columns and input parameters between the UI model types and same-named types in
 * a separately loaded assembly, and builds model columns from SSIS virtual input columns. The
 * outbound methods load the assembly by name, build a typed List of the foreign type and copy
 * properties one by one by name. The inbound method reads the same property names back. Property
 * names must match on both sides: a name the target type lacks makes GetProperty return null, and
 * the following SetValue or GetValue call throws NullReferenceException.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Reflection;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Model;
using ZENMEFEN.TaskFactory.Enums;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache
{
    /// <summary>
    /// Defines static converters used by the UI.
    /// </summary>
    public static class Converters
    {
        /// <summary>
        /// Converts the specified columns.
        /// </summary>
        /// <param name="columns">The columns to convert.</param>
        /// <returns></returns>
        public static object ConvertAdvancedLookupColumnsToLegacyAdvancedLookupColumns(ObservableCollection<AdvancedLookupColumn> columns)
        {
            // The assembly name carries the version string from Common.GetVersionNumber().
            // Assembly.Load throws if no assembly of that name can be found.
            string dllName = "ZENMEFEN.TaskFactory" + Common.GetVersionNumber() + ", Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
            Type legacyType = Assembly.Load(dllName).GetType("ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupColumn");
            // Builds a List<T> closed over the runtime type, so the result is a real typed list.
            // It is held as IList so elements can be added without knowing T at compile time.
            IList columnsList = (IList)typeof(List<>).MakeGenericType(new[] { legacyType }).GetConstructor(new Type[0]).Invoke(new object[0]);

            foreach (var column in columns)
            {
                // Activator.CreateInstance needs a public parameterless constructor on the foreign
                // type.
                var destColumn = Activator.CreateInstance(legacyType);
                // SetValue does no conversion, so each model property's type must be assignable to
                // the target property's type, or ArgumentException is thrown.
                destColumn.GetType().GetProperty("CodePage").SetValue(destColumn, column.CodePage, null);
                destColumn.GetType().GetProperty("DataType").SetValue(destColumn, column.DataType, null);
                destColumn.GetType().GetProperty("ID").SetValue(destColumn, column.ID, null);
                destColumn.GetType().GetProperty("IndexPosition").SetValue(destColumn, column.IndexPosition, null);
                destColumn.GetType().GetProperty("Length").SetValue(destColumn, column.Length, null);
                destColumn.GetType().GetProperty("Name").SetValue(destColumn, column.Name, null);
                destColumn.GetType().GetProperty("Precision").SetValue(destColumn, column.Precision, null);
                destColumn.GetType().GetProperty("Scale").SetValue(destColumn, column.Scale, null);
                destColumn.GetType().GetProperty("UseAsInput").SetValue(destColumn, column.UseAsInput, null);
                destColumn.GetType().GetProperty("UseAsOutput").SetValue(destColumn, column.UseAsOutput, null);
                columnsList.Add(destColumn);
            }

            // Returned as object because the element type is known only at run time. An empty
            // input gives an empty list.
            return columnsList;
        }

        /// <summary>
        /// Converts the input parameters to legacy input parameters.
        /// </summary>
        /// <param name="parameters">The parameters.</param>
        /// <returns>
        /// List of legacy input parameters.
        /// </returns>
        public static object ConvertInputParametersToLegacyInputParameters(ObservableCollection<InputParameter> parameters)
        {
            string dllName = "ZENMEFEN.TaskFactory" + Common.GetVersionNumber() + ", Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
            Type legacyType = Assembly.Load(dllName).GetType("ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.InputParameter");
            IList columnsList = (IList)typeof(List<>).MakeGenericType(new[] { legacyType }).GetConstructor(new Type[0]).Invoke(new object[0]);

            // Parameters with a null or empty name are dropped. For example, three parameters
            // where one name is blank give a list of two.
            foreach (var column in parameters.Where(x => !string.IsNullOrEmpty(x.ParameterName)))
            {
                var destColumn = Activator.CreateInstance(legacyType);
                destColumn.GetType().GetProperty("ParameterName").SetValue(destColumn, column.ParameterName, null);
                columnsList.Add(destColumn);
            }

            return columnsList;
        }

        /// <summary>
        /// Converts the columns property to advanced lookup columns.
        /// </summary>
        /// <param name="columnsProperty">The columns property.</param>
        /// <returns></returns>
        public static List<AdvancedLookupColumn> ConvertColumnsPropertyToAdvancedLookupColumns(object columnsProperty)
        {
            // A list that is already of the model type is returned as the same instance, with no
            // conversion.
            var columnsList = columnsProperty as List<AdvancedLookupColumn>;
            if (columnsList != null) return columnsList;
            // Anything else must be enumerable. A null argument casts to null and the foreach then
            // throws.
            var sourceColumns = ((IEnumerable)columnsProperty);
            columnsList = new List<AdvancedLookupColumn>();

            foreach (var sourceColumn in sourceColumns)
            {
                var destColumn = new AdvancedLookupColumn();
                // Convert.ToInt32 accepts other numeric widths and turns null into 0. DataType and
                // ID are unboxed by direct cast, so null or an incompatible boxed type throws
                // there.
                destColumn.CodePage = Convert.ToInt32(sourceColumn.GetType().GetProperty("CodePage").GetValue(sourceColumn, null));
                destColumn.DataType = (DataTypeEnum)sourceColumn.GetType().GetProperty("DataType").GetValue(sourceColumn, null);
                destColumn.ID = (Guid)sourceColumn.GetType().GetProperty("ID").GetValue(sourceColumn, null);
                destColumn.IndexPosition = Convert.ToInt32(sourceColumn.GetType().GetProperty("IndexPosition").GetValue(sourceColumn, null));
                destColumn.Length = Convert.ToInt32(sourceColumn.GetType().GetProperty("Length").GetValue(sourceColumn, null));
                destColumn.Name = Convert.ToString(sourceColumn.GetType().GetProperty("Name").GetValue(sourceColumn, null));
                destColumn.Precision = Convert.ToInt32(sourceColumn.GetType().GetProperty("Precision").GetValue(sourceColumn, null));
                destColumn.Scale = Convert.ToInt32(sourceColumn.GetType().GetProperty("Scale").GetValue(sourceColumn, null));
                destColumn.UseAsInput = Convert.ToBoolean(sourceColumn.GetType().GetProperty("UseAsInput").GetValue(sourceColumn, null));
                destColumn.UseAsOutput = Convert.ToBoolean(sourceColumn.GetType().GetProperty("UseAsOutput").GetValue(sourceColumn, null));

                columnsList.Add(destColumn);
            }

            return columnsList;
        }

        /// <summary>
        /// Converts the virtual columns to advanced lookup columns.
        /// </summary>
        /// <param name="args">The arguments.</param>
        /// <returns></returns>
        public static ObservableCollection<AdvancedLookupColumn> ConvertVirtualColumnsToAdvancedLookupColumns(ConnectionManagerUIArgs args)
        {
            // A null args gives an empty collection.
            var columns = new List<AdvancedLookupColumn>();
            if (args != null)
            {
                // Columns is looked up by name on the runtime type of args. If the value is not a
                // virtual input column collection, `as` yields null and no columns are added.
                var sourceColumns = args.GetType().GetProperty("Columns").GetValue(args, null) as
                    IDTSVirtualInputColumnCollection100;
                if (sourceColumns != null)
                {
                    foreach (IDTSVirtualInputColumn100 sourceColumn in sourceColumns)
                    {
                        var destColumn = new AdvancedLookupColumn();
                        destColumn.Name = sourceColumn.Name;
                        destColumn.CodePage = sourceColumn.CodePage;
                        // The SSIS data type is mapped to DataTypeEnum by numeric value.
                        destColumn.DataType = (DataTypeEnum)sourceColumn.DataType;
                        // Columns built here start at index position 0 and are marked as outputs
                        // only. ID and UseAsInput keep their defaults.
                        destColumn.IndexPosition = 0;
                        destColumn.Length = sourceColumn.Length;
                        destColumn.Precision = sourceColumn.Precision;
                        destColumn.Scale = sourceColumn.Scale;
                        destColumn.UseAsOutput = true;

                        columns.Add(destColumn);
                    }
                }
            }

            return new ObservableCollection<AdvancedLookupColumn>(columns);
        }
    }
}
