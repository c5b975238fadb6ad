/*
 * Maps pipeline column metadata to file-gateway column definitions and writes a definition's
 * properties into a custom property collection passed by reference.
 */
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;

namespace GarbeNix.TaskFactory.Components.Sources.FileGateway.OutputColumnConverters
{
    public interface IOutputColumnConverter
    {
        ColumnDefinition ConvertColumnToDefinition(IDTSExternalMetadataColumn100 properties);

        void AddPropertiesToInputColumn(ref IDTSCustomPropertyCollection100 properties, ColumnDefinition definition);
    }
}
