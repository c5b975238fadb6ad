/*
 * An indicator tag for errors that shows the warning glyph in a light gray box with a dark red
 * border. The content text is passed to the base class unchanged.
 */
using ActiproSoftware.Windows.Extensions;
using System.Windows.Media;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.Properties;

namespace GarbeNix.SqlEditor.EditorServices.Indicators
{
    public class ErrorTag : SqlIndicatorTag
    {
        /// <summary>
        /// One DeferredImage is shared by all error tags. The glyph resource is passed in as a
        /// lambda rather than read here.
        /// </summary>
        static readonly DeferredImage Image = new DeferredImage(() => MemberLists.WarningGlyph);

        public ErrorTag(string content) : base(Image, Brushes.DarkRed, Brushes.LightGray, content)
        {
        }
    }
}
