/*
 * Reformats the editor's SQL, either the selection or the whole document, by running a layout
 * process for the connected server version. The new script is written back only when that process
 * reports no errors. Parse errors are instead shown as red squiggles and error indicators on the
 * lines they name. LayoutSql wraps the work so that failures surface as a toast or a dialog
 * instead of propagating.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Media;
using ActiproSoftware.Text;
using Garvibex.SchemaEngine.Enumerations;
using GarbeNix.Common.Sql.Execution;
using GarbeNix.SqlEditor.EditorServices.Adornments;
using GarbeNix.SqlEditor.EditorServices.Indicators;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.IntelliPrompt.SmartTag;
using GarbeNix.UI;
using GarbeNix.UI.Dialog;

namespace GarbeNix.SqlEditor.Refactoring
{
    public static class SqlFormatter
    {
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification="Errors from Microsoft library not predictable.")]
        public static void LayoutSql(ISqlEditor editor)
        {
            try
            {
                LayoutSqlInternal(editor);
            }
            catch (TypeLoadException)
            {
                if (editor != null)
                {
                    editor.ShowToastError(Properties.Resources.SqlFormatter_LayoutSql_Transact_Sql_ScriptDom_cannot_be_found__layout_operation_cannot_be_performed_);
                }
            }
            catch (ReflectionTypeLoadException)
            {
                if (editor != null)
                {
                    editor.ShowToastError(Properties.Resources.SqlFormatter_LayoutSql_Transact_Sql_ScriptDom_cannot_be_found__layout_operation_cannot_be_performed_);
                }
            }
            catch (FileLoadException)
            {
                if (editor != null)
                {
                    editor.ShowToastError(Properties.Resources.SqlFormatter_LayoutSql_Transact_Sql_ScriptDom_cannot_be_found__layout_operation_cannot_be_performed_);
                }
            }
            catch (Exception ex)
            {
                if (editor != null)
                {
                    editor.DialogProvider.ShowError(Properties.Resources.SqlFormatter_LayoutSql_Layout_Operation_Failed,
                                                      String.Format(CultureInfo.CurrentCulture, Properties.Resources.SqlFormatter_LayoutOperationFailed, ex.Message));
                }
            }
        }

        /// <summary>
        /// Clears old refactoring indicators first, so squiggles from an earlier layout do not
        /// outlive this run.
        /// </summary>
        private static void LayoutSqlInternal(ISqlEditor editor)
        {
            if (editor == null)
            {
                // Not expected to ever hit this.
                return;
            }

            editor.ClearRefactoringIndicators();

            // SqlServer2008 is used when there is no broker or no primary container.
            DatabaseServerVersion version = DatabaseServerVersion.SqlServer2008;

            // Get the version information specified by user.
            // This will tell the parser how strict to be when evaluting the object name.
            // If no connection is present, just use the 
            // specified The DatabaseServerVersion.SqlServer2008 as
            // the version that we want to signify.
            if ((editor.Broker != null) && (editor.Broker.PrimaryContainer != null))
            {
                version = editor.Broker.PrimaryContainer.ServerVersion;
            }

            bool sqlSelected = true;

            int lineOffset = 0;

            string sql = editor.ActiveView.SelectedText;

            // An empty or null selection means the whole current snapshot is laid out, and
            // lineOffset stays 0.
            if (String.IsNullOrEmpty(sql))
            {
                sqlSelected = false;
                sql = editor.Document.CurrentSnapshot.Text;
            }
            else
            {
                // This is the line of the selection's first position, passed to the request along
                // with the selected text.
                lineOffset = editor.ActiveView.Selection.FirstPosition.Line;
            }

            LayoutScriptProcessRequest request = new LayoutScriptProcessRequest(
                version,
                lineOffset,
                sql,
                editor.OptionsProvider.ScriptGeneratorOptions,
                editor.Document.TabSize);

            // Runs the layout process through the editor's wait handling and returns its outcome,
            // including abort and failure flags.
            var response = editor.HandleWaitableProcess<LayoutScriptProcessRequest, LayoutScriptProcessResult>(new LayoutScriptProcess(), request);

            // When the user aborts, the method returns without a message and the text is left
            // unchanged.
            if (response.Aborted)
            {
                return;
            }

            if (!response.Succeeded)
            {
                editor.DialogProvider.ShowError(Properties.Resources.SqlFormatter_LayoutSql_Layout_Operation_Failed, "The layout operation failed:" + Environment.NewLine + Environment.NewLine + response.ErrorMessage);
                return;
            }

            // Syntax errors leave the text untouched. The error lines are marked, and a toast says
            // layout needs syntactically correct batches.
            if ((response.ResponseObject.Errors != null) && (response.ResponseObject.Errors.Count > 0))
            {
                _showExecutionErrors(editor, response.ResponseObject.Errors);
                editor.ShowToastError(Properties.Resources.SqlFormatter_LayoutSqlInternal_SQL_code_layout_will_only_succeed_on_syntactically_correct_batches_);
                return;
            }

            // A selection is replaced in place, while the whole-document case swaps all the text.
            // Both are tagged as AutoFormat changes.
            if (sqlSelected)
            {
                editor.Document.ReplaceText(TextChangeTypes.AutoFormat, editor.ActiveView.Selection.TextRange, response.ResponseObject.Script);
            }
            else
            {
                editor.Document.SetText(TextChangeTypes.AutoFormat, response.ResponseObject.Script);
            }

            // Smart tags are reset once the text has been replaced, but only if the editor
            // provides a SmartTagProvider.
            SmartTagProvider provider = editor.GetService<SmartTagProvider>();

            if (provider != null)
            {
                provider.Reset(editor);
            }
        }

        /// <summary>
        /// Marks each distinct valid error line once, using both an indicator with the error
        /// message and a red squiggle. The errors layer is obtained through GetCleanManager.
        /// </summary>
        private static void _showExecutionErrors(ISqlEditor editor, IEnumerable<SqlExecutionError> errorList)
        {
            editor.ClearRefactoringIndicators();

            // Create an adornment layer manager.
            ITextRangeAdornmentLayerManager adornmentManager = editor.AdornmentLayers.GetCleanManager(editor.AdornmentLayers.Errors);
            // Track the lines already processed.
            HashSet<int> addedLines = new HashSet<int>();
            // Add a squiggle adornment.
            ITextSnapshotLineCollection lines = editor.Document.CurrentSnapshot.Lines;

            foreach (SqlExecutionError error in errorList.Where(er => er.LineNumber > 0 && er.LineNumber <= lines.Count && addedLines.Add(er.LineNumber)))
            {
                // Error line numbers are 1-based, while the snapshot's line collection is indexed
                // from 0.
                TextRange range = lines[error.LineNumber - 1].TextRange;

                // Empty lines are skipped, as are ranges that overlap an existing adornment. Such
                // a line is still recorded in addedLines, so later errors on it are skipped too.
                if ((range.Length > 0) && !adornmentManager.OverlapsWith(range))
                {
                    // Add an indicator.
                    editor.AddRefactoringIndicator(new TextSnapshotRange(editor.CurrentSnapshot, range), new ErrorTag(TipBuilder.StartWithFailureHeading("Error: ", false).Add(error.Message).ToString()));
                    // Add an adornment.
                    adornmentManager.Add(AdornmentFactory.Squiggle(Colors.Red), range);
                }
            }
        }
    }
}
