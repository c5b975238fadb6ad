/*
 * An indicator tag that shows the RefactoredGlyph image with a slate blue border. Its background
 * is LightSteelBlue multiplied by 1.7.
 */
using ActiproSoftware.Windows.Extensions;
using System.Windows.Media;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.Properties;

namespace GarbeNix.SqlEditor.EditorServices.Indicators
{
    public class ModificationRefactoringTag : SqlIndicatorTag
    {
        /// <summary>
        /// One DeferredImage is shared by all tags of this type, with the resource passed in as a
        /// lambda.
        /// </summary>
        static readonly DeferredImage Image = new DeferredImage(() => MemberLists.RefactoredGlyph);

        public ModificationRefactoringTag(string content)
            : base(Image, Brushes.SlateBlue, (Colors.LightSteelBlue*1.7f).ToSolidColorBrush(), content)
        {
        }
    }
}
