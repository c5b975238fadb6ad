/*
 * Adapts a DeferredImage to the IntelliPrompt image source interface, so the image is loaded and
 * converted only when the editor first asks for it.
 */
using System;
using System.Windows.Media;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;

namespace GarbeNix.SqlEditor.Helper
{
    public class DeferredImageSourceProvider : IImageSourceProvider
    {
        private readonly DeferredImage _deferredImage;

        public DeferredImageSourceProvider(DeferredImage deferredImage)
        {
            if (deferredImage == null)
                throw new ArgumentNullException("deferredImage");

            _deferredImage = deferredImage;
        }

        /// <summary>
        /// After the first call, the same cached BitmapImage is returned each time.
        /// </summary>
        public ImageSource GetImageSource()
        {
            return _deferredImage.GetImage();
        }
    }
}
