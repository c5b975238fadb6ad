/*
 * Lets HTML tip content use plain integers as image sources: a src that parses as an integer is
 * resolved through SqlImageHelper's table, and any other src goes to the base provider.
 */
using System.Globalization;
using System.Windows.Controls;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;

namespace GarbeNix.SqlEditor.Helper
{
    internal class SqlImageHtmlContentProvider
        : HtmlContentProvider
    {
        public SqlImageHtmlContentProvider(string htmlSnippet)
            : base(htmlSnippet)
        {
        }

        protected override Image GetImage(string source)
        {
            int index;
            // Parsing uses the invariant culture, so "12" resolves the same way on every locale. A
            // number outside the table gives a null Image.
            if (int.TryParse(source, NumberStyles.Integer, CultureInfo.InvariantCulture, out index))
                return SqlImageHelper.GetImageControl(index);

            return base.GetImage(source);
        }
    }
}
