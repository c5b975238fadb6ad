/*
 * An indicator tag that shows the ExpandWildcards glyph with a dark green border. Its background
 * is DarkSeaGreen multiplied by 1.7 and turned into a brush.
 */
using ActiproSoftware.Windows.Extensions;
using System.Windows.Media;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.Properties;

namespace GarbeNix.SqlEditor.EditorServices.Indicators
{
    public class ExpansionRefactoringTag : SqlIndicatorTag
    {
        /// <summary>
        /// One DeferredImage is shared by all tags of this type. The resource is passed in as a
        /// lambda.
        /// </summary>
        static readonly DeferredImage Image = new DeferredImage(() => MemberLists.ExpandWildcards);

        public ExpansionRefactoringTag(string content)
            : base(Image, Brushes.DarkGreen, (Colors.DarkSeaGreen*1.7f).ToSolidColorBrush(), content)
        {
        }
    }
}
