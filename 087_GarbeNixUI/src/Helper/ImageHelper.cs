namespace GarbeNix.UI.Helper
{
    using System;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Drawing.Imaging;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Provides helper functionality for images.
    /// </summary>
    public static class ImageHelper
    {
        /// <summary>
        /// Gets a <see cref="ColorMatrix"/> which will convert the source
        /// image to grey-scale.
        /// </summary>
        /// <value>
        /// The grey scale <see cref="ColorMatrix"/>.
        /// </value>
        private static ColorMatrix GreyScaleColorMatrix
        {
            get
            {
                // Each output channel is the same weighted sum of R, G and B, which gives a grey.
                // Row 3 halves the alpha, so the disabled image is also half transparent.
                return new ColorMatrix(
                    new[]
                        {
                            new[] { GraphicsHelper.LuminanceR, GraphicsHelper.LuminanceR, GraphicsHelper.LuminanceR, 0F, 0F },
                            new[] { GraphicsHelper.LuminanceG, GraphicsHelper.LuminanceG, GraphicsHelper.LuminanceG, 0F, 0F },
                            new[] { GraphicsHelper.LuminanceB, GraphicsHelper.LuminanceB, GraphicsHelper.LuminanceB, 0F, 0F },
                            new[] { 0F, 0F, 0F, .5F, 0F },
                            new[] { 0F, 0F, 0F, 0F, 1F }
                        });
            }
        }

        /// <summary>
        /// Changes the hue of the given bitmap. The given saturation and
        /// brightness scales will be applied to the bitmap.
        /// </summary>
        /// <param name="bmp">The bitmap to operate on.</param>
        /// <param name="hue">The new hue.</param>
        /// <param name="saturationScale">The saturation scale to apply to the bitmap.</param>
        /// <param name="brightnessScale">The brightness scale to apply to the bitmap.</param>
        public static void ChangeHue(
            Bitmap bmp,
            float hue,
            float saturationScale,
            float brightnessScale)
        {
            if (bmp == null)
            {
                throw new ArgumentNullException("bmp");
            }
            var rect = new Rectangle(0, 0, bmp.Width, bmp.Height);
            // The data is locked as 32bppArgb whatever the stored format, so each pixel is 4 bytes
            // in B, G, R, A order.
            var bitmapData = bmp.LockBits(rect, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);
            var scan = bitmapData.Scan0;
            // This assumes the stride equals width × 4. That holds for 32bpp data, because every
            // row is already a multiple of 4 bytes.
            var byteCount = (bmp.Width * bmp.Height) * 4;
            var pixels = new byte[byteCount];
            Marshal.Copy(scan, pixels, 0, byteCount);
            for (var i = 0; i < pixels.Length; i += 4)
            {
                float saturation;
                float brightness;
                // The bytes are passed in R, G, B order, which is the reverse of memory order. The
                // current hue is read but replaced by the hue argument.
                ColorHelper.RgbToHsb(pixels[i + 2], pixels[i + 1], pixels[i], out _, out saturation, out brightness);
                var color = ColorHelper.FromHsb(hue, saturation * saturationScale, brightness * brightnessScale);
                pixels[i + 2] = color.R;
                pixels[i + 1] = color.G;
                // The alpha byte at i + 3 is left as it was.
                pixels[i] = color.B;
            }
            Marshal.Copy(pixels, 0, scan, byteCount);
            // The pixels are written back only when the loop finishes; an exception in the loop
            // leaves the bits locked.
            bmp.UnlockBits(bitmapData);
        }

        /// <summary>
        /// Makes a copy of a given bitmap in 32bppArgb.
        /// </summary>
        /// <param name="source">The source image to operate on.</param>
        /// <returns>A new Bitmap containing the copied source image.</returns>
        public static Bitmap CopyImage(this Image source)
        {
            if (source == null)
            {
                // Null input gives null here, while the Generate methods throw on null.
                return null;
            }
            Bitmap bitmap = null;
            try
            {
                bitmap = new Bitmap(source.Width, source.Height, PixelFormat.Format32bppArgb);
                using (var graphics = Graphics.FromImage(bitmap))
                {
                    graphics.DrawImage(source, new Rectangle(0, 0, source.Width, source.Height), 0, 0, source.Width, source.Height, GraphicsUnit.Pixel);
                    // Returning inside the using still disposes the Graphics; the bitmap now
                    // belongs to the caller.
                    return bitmap;
                }
            }
            catch (Exception)
            {
                // The bitmap is disposed only on failure, so a half-built bitmap is not left
                // behind.
                if (bitmap != null)
                {
                    bitmap.Dispose();
                }
                throw;
            }
        }

        /// <summary>
        /// Draws Alpha corrected image.
        /// </summary>
        /// <param name="graphics">Graphics to draw the image on.</param>
        /// <param name="source">Image to manipulate.</param>
        /// <param name="alpha">Alpha level.</param>
        /// <exception cref="ArgumentNullException"><paramref name="source"/></exception>
        public static void DrawAlphaImage(this Graphics graphics, Image source, int alpha)
        {
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }
            DrawAlphaImage(graphics, source, alpha, new Rectangle(0, 0, source.Width, source.Height));
        }

        /// <summary>
        /// Uses alpha channel to draw images.
        /// </summary>
        /// <param name="graphics">The graphics to draw into.</param>
        /// <param name="source">The source image being drawn.</param>
        /// <param name="alpha">The alpha value to use.</param>
        /// <param name="destinationRect">The rectangle to draw into.</param>
        /// <exception cref="ArgumentNullException">If <paramref name="graphics"/> is null.
        /// -Or-
        /// If <paramref name="source"/> is null.
        /// </exception>
        public static void DrawAlphaImage(this Graphics graphics, Image source, int alpha, Rectangle destinationRect)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }
            var colorMatrix = new ColorMatrix();
            using (var imageAttributes = new ImageAttributes())
            {
                // The alpha is scaled from 0–255 to a 0–1 factor on the source alpha. For example,
                // 128 gives about 0.5, and values above 255 are clamped by GDI+ at 1.
                colorMatrix.Matrix33 = alpha / 255F;
                imageAttributes.SetColorMatrix(colorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
                graphics.DrawImage(source, destinationRect, 0, 0, source.Width, source.Height, GraphicsUnit.Pixel, imageAttributes);
            }
        }

        /// <summary>
        /// Uses alpha channel to draw images.
        /// </summary>
        /// <param name="graphics">Graphics to draw the image on.</param>
        /// <param name="source">Image to manipulate.</param>
        /// <param name="alpha">Alpha Level.</param>
        /// <param name="x">X Value.</param>
        /// <param name="y">Y Value.</param>
        /// <param name="sourceWidth">Width of Image.</param>
        /// <param name="sourceHeight">Height of Image.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "y", Justification = "Perfectly obvious that is a co-ordinate")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "x", Justification = "Perfectly obvious that is a co-ordinate")]
        public static void DrawAlphaImageOffset(this Graphics graphics, Image source, float alpha, int x, int y, int sourceWidth, int sourceHeight)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }
            var colorMatrix = new ColorMatrix();
            using (var imageAttributes = new ImageAttributes())
            {
                // This overload takes the alpha factor directly, from 0 to 1, not a byte value.
                colorMatrix.Matrix33 = alpha;
                imageAttributes.SetColorMatrix(colorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
                // Only the top-left sourceWidth × sourceHeight area of the source is drawn, at 1:1
                // scale.
                graphics.DrawImage(source, new Rectangle(x, y, sourceWidth, sourceHeight), 0, 0, sourceWidth, sourceHeight, GraphicsUnit.Pixel, imageAttributes);
            }
        }

        /// <summary>
        /// Uses alpha channel to draw images.
        /// </summary>
        /// <param name="graphics">Graphics to draw the image on.</param>
        /// <param name="source">Image to manipulate.</param>
        /// <param name="alpha">Alpha Level.</param>
        /// <param name="x">X Value.</param>
        /// <param name="y">Y Value.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "y", Justification = "Perfectly obvious that is a co-ordinate")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "x", Justification = "Perfectly obvious that is a co-ordinate")]
        public static void DrawAlphaImageOffset(this Graphics graphics, Image source, int alpha, int x, int y)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }
            // Converts the byte alpha to the 0–1 factor that the float overload expects.
            DrawAlphaImageOffset(graphics, source, alpha / 255F, x, y, source.Width, source.Height);
        }

        /// <summary>
        /// Draws the negative of the image.
        /// </summary>
        /// <param name="graphics">Graphics to draw the image on.</param>
        /// <param name="source">Image to manipulate.</param>
        /// <param name="drawRect">Draw Rectangle.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "y", Justification = "Perfectly obvious that is a co-ordinate")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "x", Justification = "Perfectly obvious that is a co-ordinate")]
        public static void DrawNegativeImage(this Graphics graphics, Image source, Rectangle drawRect)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }
            using (var imageAttributes = new ImageAttributes())
            {
                // With the matrix, each channel becomes 1 - c. The last row adds the 1 after the
                // -1 rows negate. Alpha is kept.
                var colorMatrix = new ColorMatrix(
                    new[]
                        {
                            new[] { -1F, 0F, 0F, 0F, 0F },
                            new[] { 0F, -1F, 0F, 0F, 0F },
                            new[] { 0F, 0F, -1F, 0F, 0F },
                            new[] { 0F, 0F, 0F, 1F, 0F },
                            new[] { 1F, 1F, 1F, 0F, 1F }
                        });
                imageAttributes.SetColorMatrix(colorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
                // The source area is taken from drawRect's size, so the image is cropped, not
                // scaled, to fit drawRect.
                graphics.DrawImage(source, drawRect, 0, 0, drawRect.Width, drawRect.Height, GraphicsUnit.Pixel, imageAttributes);
            }
        }

        /// <summary>
        /// Generates a new image with a different alpha value.
        /// </summary>
        /// <param name="source">The source image to operate on.</param>
        /// <param name="alpha">The alpha value to set.</param>
        /// <returns>A new image with the specified alpha applied.</returns>
        public static Image GenerateAlphaImage(this Image source, int alpha)
        {
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }
            Bitmap bitmap = null;
            try
            {
                // A premultiplied format is used, so the scaled alpha is kept with matching colour
                // values when the bitmap is drawn later.
                bitmap = new Bitmap(source.Width, source.Height, PixelFormat.Format32bppPArgb);
                using (var graphics = Graphics.FromImage(bitmap))
                {
                    using (var imageAttributes = new ImageAttributes())
                    {
                        var alphaScale = alpha / 255F;
                        var colorMatrix = new ColorMatrix(
                            new[]
                                {
                                    new[] { 1F, 0F, 0F, 0F, 0F },
                                    new[] { 0F, 1F, 0F, 0F, 0F },
                                    new[] { 0F, 0F, 1F, 0F, 0F },
                                    new[] { 0F, 0F, 0F, alphaScale, 0F },
                                    new[] { 0F, 0F, 0F, 0F, 1F }
                                });
                        imageAttributes.SetColorMatrix(colorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
                        graphics.DrawImage(source, new Rectangle(0, 0, source.Width, source.Height), 0, 0, source.Width, source.Height, GraphicsUnit.Pixel, imageAttributes);
                    }
                    return bitmap;
                }
            }
            catch (Exception)
            {
                if (bitmap != null)
                {
                    bitmap.Dispose();
                }
                throw;
            }
        }

        /// <summary>
        /// Generates a new image to represent a disabled version of the given image.
        /// </summary>
        /// <param name="source">The image to generate a disabled version of.</param>
        /// <returns>A new image object representing a disabled version of the given image.</returns>
        public static Image GenerateDisabledImage(this Image source)
        {
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }
            Bitmap bitmap = null;
            try
            {
                bitmap = new Bitmap(source.Width, source.Height, PixelFormat.Format32bppPArgb);
                using (var graphics = Graphics.FromImage(bitmap))
                {
                    using (var imageAttributes = new ImageAttributes())
                    {
                        imageAttributes.SetColorMatrix(GreyScaleColorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
                        graphics.DrawImage(source, new Rectangle(0, 0, source.Width, source.Height), 0, 0, source.Width, source.Height, GraphicsUnit.Pixel, imageAttributes);
                    }
                    return bitmap;
                }
            }
            catch (Exception)
            {
                if (bitmap != null)
                {
                    bitmap.Dispose();
                }
                throw;
            }
        }

        /// <summary>
        /// Generates a new image to represent the normal version of the given hot version of an image.
        /// </summary>
        /// <param name="source">The source image to convert to a normal.</param>
        /// <returns>A new image containing the normal of the image.</returns>
        public static Image GenerateNormalFromHot(this Image source)
        {
            // With a multiplier of 0.6, each pixel keeps 60% of its colour and takes 40% from its
            // grey value.
            return GenerateNormalFromHot(source, 0.6F);
        }

        /// <summary>
        /// Generates a new image to represent the normal version of the given hot version of an image.
        /// </summary>
        /// <param name="source">The source image to convert to a normal.</param>
        /// <param name="saturationMultiplier">The multiplier to reduce the saturation of the hot image by.</param>
        /// <returns>A new image containing the normal of the image.</returns>
        public static Image GenerateNormalFromHot(this Image source, float saturationMultiplier)
        {
            if (source == null)
            {
                return null;
            }
            Bitmap bitmap = null;
            try
            {
                bitmap = new Bitmap(source.Width, source.Height, PixelFormat.Format32bppPArgb);
                using (var graphics = Graphics.FromImage(bitmap))
                {
                    var saturation = saturationMultiplier;
                    // This is the standard saturation matrix: s × identity + (1 - s) × luminance.
                    // At s = 1 the image is unchanged, and at s = 0 it is fully grey.
                    var inverse = 1F - saturation;
                    var red = GraphicsHelper.LuminanceR * inverse;
                    var green = GraphicsHelper.LuminanceG * inverse;
                    var blue = GraphicsHelper.LuminanceB * inverse;
                    var colorMatrix = new ColorMatrix(
                        new[]
                            {
                                new[] { red + saturation, red, red, 0F, 0F },
                                new[] { green, green + saturation, green, 0F, 0F },
                                new[] { blue, blue, blue + saturation, 0F, 0F },
                                new[] { 0F, 0F, 0F, 1F, 0F },
                                new[] { 0F, 0F, 0F, 0F, 1F }
                            });
                    using (var imageAttributes = new ImageAttributes())
                    {
                        imageAttributes.SetColorMatrix(colorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
                        graphics.DrawImage(source, new Rectangle(0, 0, source.Width, source.Height), 0, 0, source.Width, source.Height, GraphicsUnit.Pixel, imageAttributes);
                    }
                    return bitmap;
                }
            }
            catch
            {
                if (bitmap != null)
                {
                    bitmap.Dispose();
                }
                throw;
            }
        }

        /// <summary>
        /// Limits the given size to a maximum size.
        /// </summary>
        /// <param name="originalSize">The original size to limit.</param>
        /// <param name="maximumSize">The maximum size allowed.</param>
        /// <returns>A new size structure with the limitation applied.</returns>
        public static Size LimitTo(this Size originalSize, Size maximumSize)
        {
            if (originalSize.Width <= maximumSize.Width && originalSize.Height <= maximumSize.Height)
            {
                return originalSize;
            }
            // This equals maximum ÷ original. For 400×200 limited to 100×100, the scales are 0.25
            // and 0.5. The smaller one keeps the aspect ratio, giving 100×50.
            var widthScale = 1F / (originalSize.Width * 1F / maximumSize.Width);
            var heightScale = 1F / (originalSize.Height * 1F / maximumSize.Height);
            var scale = Math.Min(widthScale, heightScale);
            // The cast truncates, so a very small scale can give a zero dimension.
            return new Size((int)(originalSize.Width * scale), (int)(originalSize.Height * scale));
        }

        /// <summary>
        /// Resizes the given image to a maximum size.
        /// </summary>
        /// <param name="image">The image to resize.</param>
        /// <param name="maximumSize">The maximum size allowed for the image.</param>
        /// <returns>A new Image object containing a resized version of the given image.</returns>
        public static Image LimitTo(this Image image, Size maximumSize)
        {
            if (image == null)
            {
                throw new ArgumentNullException("image");
            }
            var size = LimitTo(image.Size, maximumSize);
            // An image that already fits is still copied, so the caller always gets a new Image to
            // dispose.
            return ScaleTo(image, size);
        }

        /// <summary>
        /// Scales the original image to a new size.
        /// </summary>
        /// <param name="source">The image to scale.</param>
        /// <param name="size">The size to scale the image to.</param>
        /// <returns>A new image object.</returns>
        public static Image ScaleTo(this Image source, Size size)
        {
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }
            Bitmap bitmap = null;
            try
            {
                // The Bitmap(Image, Size) constructor already draws a scaled copy. The draw below
                // repaints it over the whole area.
                bitmap = new Bitmap(source, size);
                using (var graphics = Graphics.FromImage(bitmap))
                {
                    graphics.SmoothingMode = SmoothingMode.HighQuality;
                    graphics.CompositingMode = CompositingMode.SourceCopy;
                    graphics.DrawImage(source, new Rectangle(0, 0, size.Width, size.Height), new Rectangle(0, 0, source.Width, source.Height), GraphicsUnit.Pixel);
                }
                return bitmap;
            }
            catch
            {
                if (bitmap != null)
                {
                    bitmap.Dispose();
                }
                throw;
            }
        }
    }
}
