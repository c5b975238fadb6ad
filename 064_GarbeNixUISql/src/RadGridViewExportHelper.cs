/*
 * Maps a grid's export format to a file extension and a save-dialog filter. It then asks the user
 * for a target file through FileHandler.GetSaveFileName and writes the grid's export into that
 * file. The two-argument overload forwards with no default name, so both overloads share the same
 * validation, dialog and write steps. The return value is the chosen path, or null when no file
 * was picked, so callers can tell a finished export from a cancelled one.
 */
#region Using Directives

using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using GarbeNix.UI.Dialog;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

#endregion

// ReSharper disable once CheckNamespace
namespace GarbeNix.UI.Sql
{
    public static class RadGridViewExportHelper
    {
        #region Constants

        /// <summary>
        /// Each extension pairs with the filter below it; each filter uses the
        /// "description|pattern" form that a save dialog expects.
        /// </summary>
        public const string CsvExtension = ".csv";
        public const string CsvFilter = "Comma Separated Values (*.CSV)|*.csv";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "Ml", Justification = "Acronym")]
        public const string ExcelMlExtension = ".xml";
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "Ml", Justification = "Acronym")]
        public const string ExcelMlFilter = "ExcelML (*.xml)|*.xml";
        public const string HtmlExtension = ".html";
        public const string HtmlFilter = "Web Page (*.html)|*.html";
        public const string TabDelimitedExtension = ".txt";
        public const string TabDelimitedFilter = "Tab Delimited (*.txt)|*.txt";
        public const string WordExtension = ".doc";
        public const string WordFilter = "Word (*.doc)|*.doc";

        #endregion

        #region Static Methods


        /// <summary>
        /// Exports the given grid view to a user specified filename
        /// </summary>
        /// <returns> A string value of the full file path where the data was exported to.</returns>
        public static string ExportRadGridViewData(GridViewDataControl gridView, GridViewExportOptions gridViewExportOptions)
        {
            // A null default name makes the dialog suggest "Export 1" plus the format's extension.
            return ExportRadGridViewData(gridView, gridViewExportOptions, null);
        }

        /// <summary>
        /// Exports the given grid view to a user specified filename
        /// </summary>
        /// <returns> A string value of the full file path where the data was exported to.</returns>
        public static string ExportRadGridViewData(GridViewDataControl gridView, GridViewExportOptions gridViewExportOptions, string defaultFileName)
        {
            if (gridView == null)
            {
                throw new ArgumentNullException("gridView");
            }

            if (gridViewExportOptions == null)
            {
                throw new ArgumentNullException("gridViewExportOptions");
            }

            string exportFileName;
            string defaultExtension;
            string exportFilter;
            string exportTitle;

            // Only these four formats have a mapping; any other value of Format reaches the
            // default branch and throws before any dialog is shown.
            switch (gridViewExportOptions.Format)
            {
                case ExportFormat.Html:
                    defaultExtension = HtmlExtension;
                    exportFilter = HtmlFilter;
                    break;
                case ExportFormat.Text:
                    defaultExtension = TabDelimitedExtension;
                    exportFilter = TabDelimitedFilter;
                    break;
                case ExportFormat.ExcelML:
                    defaultExtension = ExcelMlExtension;
                    exportFilter = ExcelMlFilter;
                    break;
                case ExportFormat.Csv:
                    defaultExtension = CsvExtension;
                    exportFilter = CsvFilter;
                    break;
                default:
#pragma warning disable 0612
                    throw new ArgumentOutOfRangeException("gridViewExportOptions");
#pragma warning restore 0612
            }

            exportTitle = "Export";

            // The file is written only when the dialog reports success and the chosen name isn't
            // blank; for example, a Csv export with no default name suggests "Export 1.csv".
            if (FileHandler.GetSaveFileName(out exportFileName, defaultExtension, exportFilter, exportTitle, string.IsNullOrWhiteSpace(defaultFileName) ? "Export 1" + defaultExtension : defaultFileName, null, null) && !string.IsNullOrWhiteSpace(exportFileName))
            {
                // FileMode.Create replaces an existing file of the same name, and the using block
                // closes the stream even if Export throws.
                using (Stream stream = new FileStream(exportFileName, FileMode.Create, FileAccess.Write))
                {
                    gridView.Export(stream, gridViewExportOptions);
                }
            }
            else
            {
                // A cancelled or blank choice is reported as null, so callers never get a name for
                // a file that wasn't written.
                exportFileName = null;
            }

            return exportFileName;
        }

        #endregion
    }
}
