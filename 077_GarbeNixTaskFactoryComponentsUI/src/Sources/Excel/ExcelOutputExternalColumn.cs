/*
 * Extends the shared output external column model with Excel-specific fields: a column index shown
 * under a friendly label, and two integer ids.
 */
using System.ComponentModel;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.Components.UI.Models;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Excel
{
    public class ExcelOutputExternalColumn : OutputExternalColumn
    {
        [DisplayName("Excel Column Index")]
        public int ColumnIndex { get; set; }

        /// <summary>
        /// Browsable(false) keeps these ids out of the property grid, so only ColumnIndex is
        /// editable there.
        /// </summary>
        [Browsable(false)]
        public int InvalidOutputLineageId { get; set; }

        [Browsable(false)]
        public int InvalidExternalMetadataColumnId { get; set; }
    }
}
