/*
 * A tagger for SqlIndicatorTag items in one code document. It is registered under the key
 * "SqlIndicator" and ordered after the "Token" tagger.
 */
using ActiproSoftware.Text;
using ActiproSoftware.Text.Outlining;
using ActiproSoftware.Text.Tagging;
using ActiproSoftware.Text.Tagging.Implementation;
using ActiproSoftware.Text.Utility;

namespace GarbeNix.SqlEditor.EditorServices.Indicators
{
    internal class SqlIndicatorTagger : IndicatorClassificationTaggerBase<SqlIndicatorTag>
    {
        public SqlIndicatorTagger(ICodeDocument document)
            : base("SqlIndicator", new[] { new Ordering("Token", OrderPlacement.After) }, document, true)
        {
        }
    }
}
