/*
 * Base output column for file-gateway sources. It keeps two IDs hidden from the property grid and
 * offers empty load and save hooks that subclasses override to persist their own custom
 * properties.
 */
namespace GarbeNix.TaskFactory.Components.UI.Sources.FileGateway.OutputColumns
{
    #region Import Directives

    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

    using GarbeNix.TaskFactory.Components.UI.Models;

    using System.ComponentModel;

    #endregion


    public class FileExternalOutputColumn : OutputExternalColumn
    {
        #region Properties

        /// <summary>
        /// Browsable(false) keeps these IDs out of the property grid the user edits.
        /// </summary>
        [Browsable(false)]
        public int InvalidOutputLineageId { get; set; }

        [Browsable(false)]
        public int InvalidExternalMetadataColumnId { get; set; }

        #endregion


        #region Public Methods

        /// <summary>
        /// Empty by default, so a column type with no extra properties reads and writes nothing.
        /// </summary>
        public virtual void LoadProperties(IDTSCustomPropertyCollection100 properties)
        {
        }

        public virtual void SaveProperties(IDTSCustomPropertyCollection100 properties)
        {
        }

        #endregion
    }
}
