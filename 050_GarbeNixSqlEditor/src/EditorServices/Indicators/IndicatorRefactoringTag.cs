/*
 * An indicator tag that shows the LineIndicator glyph in a light yellow box with a goldenrod
 * border. The content text is passed to the base class unchanged.
 */
using ActiproSoftware.Windows.Extensions;
using System.Windows.Media;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.Properties;

namespace GarbeNix.SqlEditor.EditorServices.Indicators
{
    public class IndicatorRefactoringTag : SqlIndicatorTag
    {
        /// <summary>
        /// One DeferredImage is shared by all tags of this type, with the resource passed in as a
        /// lambda.
        /// </summary>
        static readonly DeferredImage Image = new DeferredImage(() => MemberLists.LineIndicator);

        public IndicatorRefactoringTag(string content) : base(Image, Brushes.Goldenrod, Brushes.LightYellow, content)
        {
        }
    }
}
