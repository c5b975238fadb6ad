/*
 * Base class for indicator tags that mark a range with the refactoring highlight classification
 * and draw a glyph in the indicator margin. A subclass supplies the image, the border brush, the
 * background brush and optional content text. CreateGlyph wraps the image in a rounded, bordered
 * box sized to the bounds the editor passes. Non-empty content is turned into a content provider,
 * and null or empty content leaves that property unset.
 */
using System;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Tagging.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using ActiproSoftware.Text.Tagging;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.Tokenization;
using Image = System.Windows.Controls.Image;

namespace GarbeNix.SqlEditor.EditorServices.Indicators
{
    public abstract class SqlIndicatorTag : IndicatorClassificationTagBase
    {
        private readonly DeferredImage _image;
        private readonly Brush _border;
        private readonly Brush _background;

        /// <summary>
        /// Every subclass reports the same classification, so all indicator ranges share one
        /// highlight style.
        /// </summary>
        public override IClassificationType ClassificationType
        {
            get { return SqlTokenTagger.RefactoringHighlightStyle; }
        }

        protected SqlIndicatorTag(DeferredImage image, Brush border, Brush background, string content)
        {
            // The three checks make the constructor throw at once for a missing image or brush,
            // instead of failing later in CreateGlyph.
            if (image == null) throw new ArgumentNullException("image");
            if (border == null) throw new ArgumentNullException("border");
            if (background == null) throw new ArgumentNullException("background");
            _image = image;
            _border = border;
            _background = background;

            // For null or empty content no content provider is created, and the tag keeps whatever
            // ContentProvider value the base class holds.
            if (!String.IsNullOrEmpty(content))
                ContentProvider = ContentProviderFactory.CreateContentProvider(content);
        }

        /// <summary>
        /// Builds a new element on each call. The box takes the bounds' size, and the image inside
        /// keeps its own pixel width and height with a margin of 2 on every side. GetImage is
        /// called on every call rather than once in the constructor.
        /// </summary>
        public override FrameworkElement CreateGlyph(IEditorViewLine viewLine, TagSnapshotRange<IIndicatorTag> tagRange, Rect bounds)
        {
            var image = _image.GetImage();
            return new Border
            {
                Width = bounds.Width,
                Height = bounds.Height,
                Background = _background,
                BorderBrush = _border,
                BorderThickness = new Thickness(1),
                CornerRadius = new CornerRadius(2.5),
                Child = new Image
                {
                    Margin = new Thickness(2),
                    Source = image,
                    Width = image.PixelWidth,
                    Height = image.PixelHeight
                }
            };

        }
    }
}
