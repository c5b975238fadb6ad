/*
 * Holds a loader for a GDI+ image and converts its result into a WPF BitmapImage only when first
 * requested. The converted image is cached, so the loader is not called again after a successful
 * conversion.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Media.Imaging;

namespace GarbeNix.SqlEditor.Helper
{
    public class DeferredImage
    {
        private readonly Func<Image> _imageLoader;
        private BitmapImage _image;

        public DeferredImage(Func<Image> imageLoader)
        {
            if (imageLoader == null)
                throw new ArgumentNullException("imageLoader");

            _imageLoader = imageLoader;
        }

        private static BitmapImage ToBitmapImage(Image bitmap)
        {
            using (var stream = new MemoryStream())
            {
                // Round-trips through an in-memory PNG. BitmapCacheOption.OnLoad makes EndInit
                // read the whole stream, so the stream can be disposed when the using block ends.
                bitmap.Save(stream, ImageFormat.Png);
                stream.Position = 0;

                var image = new BitmapImage();
                image.BeginInit();
                image.StreamSource = stream;
                image.CacheOption = BitmapCacheOption.OnLoad;
                image.EndInit();
                return image;
            }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Not appropriate here")]
        public BitmapImage GetImage()
        {
            return _image ?? (_image = ToBitmapImage(_imageLoader()));
        }
    }
}
