/*
 * Supplies outlining for SQL documents from the SqlParseData stored on the document. It returns
 * null when the snapshot, the code document or that parse data is missing, so no outlining is
 * offered then.
 */
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining;
using GarbeNix.SqlEditor.EditorServices.Outlining;

namespace GarbeNix.SqlEditor.EditorServices
{
    /// <summary>
    /// Custom T-SQL outliner.
    /// </summary>
    internal class SqlOutliner : IOutliner
    {
        public IOutliningSource GetOutliningSource(ITextSnapshot snapshot)
        {
            if (snapshot == null)
            {
                return null;
            }

            var codeDocument = snapshot.Document as ICodeDocument;
            if (codeDocument == null)
            {
                return null;
            }

            var sqlParseData = codeDocument.ParseData as SqlParseData;
            if (sqlParseData == null)
            {
                return null;
            }

            var source = new SqlOutliningSource(snapshot, sqlParseData.OutliningData);
            // Moves the node ranges onto the requested snapshot, since the parse data can describe
            // an earlier one.
            source.TranslateTo(snapshot);
            return source;
        }

        /// <summary>
        /// Outlining is recomputed whenever the document's parse data changes.
        /// </summary>
        public AutomaticOutliningUpdateTrigger UpdateTrigger
        {
            get { return AutomaticOutliningUpdateTrigger.ParseDataChanged; }
        }
    }
}
