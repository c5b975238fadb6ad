/*
 * Adds a column position to a file-gateway external output column. It stores the position as an
 * integer custom property named "Index", so the position survives in the component metadata
 * between designer sessions.
 */
namespace GarbeNix.TaskFactory.Components.UI.Sources.FileGateway.OutputColumns
{
    #region Import Directives

    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

    using GarbeNix.TaskFactory.Components.UI.Models;

    using System.ComponentModel;

    #endregion


    public sealed class CsvExternalOutputColumn : FileExternalOutputColumn
    {
        #region Constants and Fields

        private const string IndexProperty = "Index";

        #endregion


        #region Properties

        [DisplayName("Column Index")]
        public int Index { get; set; }

        #endregion


        #region Public Methods

        public override void LoadProperties(IDTSCustomPropertyCollection100 properties)
        {
            // Reads the "Index" custom property as an int, passing 0 as the default value to the
            // helper.
            this.Index = MetadataHelpers.GetCustomPropertyValueInCollection < int >(properties, CsvExternalOutputColumn.IndexProperty, 0);
        }

        public override void SaveProperties(IDTSCustomPropertyCollection100 properties)
        {
            // Writes Index under the same "Index" name that LoadProperties reads, so a save
            // followed by a load returns the same column position.
            MetadataHelpers.CreateCustomPropertyInCollection < int >(properties, CsvExternalOutputColumn.IndexProperty, string.Empty, this.Index, string.Empty, true);
        }

        #endregion
    }
}
