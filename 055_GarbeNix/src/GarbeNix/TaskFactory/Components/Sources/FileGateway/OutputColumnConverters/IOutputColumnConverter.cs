using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;

namespace GarbeNix.TaskFactory.Components.Sources.FileGateway.OutputColumnConverters
{
    /// <summary>
    /// Interface defining methods for Output Column Converters
    /// </summary>
    public interface IOutputColumnConverter
    {
        /// <summary>
        /// Converts a IDTSExternalMetadataColumn100 to a column definition
        /// </summary>
        /// <param name="properties"></param>
        /// <returns></returns>
        ColumnDefinition ConvertColumnToDefinition(IDTSExternalMetadataColumn100 properties);

        /// <summary>
        /// Adds properties to an existing collection based on a column definition
        /// </summary>
        /// <param name="properties"></param>
        /// <param name="definition"></param>
        void AddPropertiesToInputColumn(ref IDTSCustomPropertyCollection100 properties, ColumnDefinition definition);
    }
}
