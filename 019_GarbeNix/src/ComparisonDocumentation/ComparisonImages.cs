using System.Drawing;
using System.Globalization;
using System.Resources;

namespace ComparisonDocumentation
{
  /// <summary>
  /// The images that mark a comparison pair's state in generated documents (16 and 32 pixel
  /// sizes), read from ComparisonImages.resx.
  /// </summary>
  internal static class ComparisonImages
  {
    private static ResourceManager _resourceManager;

    internal static CultureInfo Culture { get; set; }

    internal static ResourceManager ResourceManager
    {
      get { return _resourceManager ?? (_resourceManager = new ResourceManager("ComparisonDocumentation.ComparisonImages", typeof(ComparisonImages).Assembly)); }
    }

    internal static Bitmap Equal16
    {
      get { return (Bitmap)ResourceManager.GetObject("Equal16", Culture); }
    }

    internal static Bitmap Equal32
    {
      get { return (Bitmap)ResourceManager.GetObject("Equal32", Culture); }
    }

    internal static Bitmap NotEqual16
    {
      get { return (Bitmap)ResourceManager.GetObject("NotEqual16", Culture); }
    }

    internal static Bitmap NotEqual32
    {
      get { return (Bitmap)ResourceManager.GetObject("NotEqual32", Culture); }
    }

    internal static Bitmap LeftOnly16
    {
      get { return (Bitmap)ResourceManager.GetObject("LeftOnly16", Culture); }
    }

    internal static Bitmap LeftOnly32
    {
      get { return (Bitmap)ResourceManager.GetObject("LeftOnly32", Culture); }
    }

    internal static Bitmap RightOnly16
    {
      get { return (Bitmap)ResourceManager.GetObject("RightOnly16", Culture); }
    }

    internal static Bitmap RightOnly32
    {
      get { return (Bitmap)ResourceManager.GetObject("RightOnly32", Culture); }
    }

    internal static Bitmap EqualWithChildren16
    {
      get { return (Bitmap)ResourceManager.GetObject("EqualWithChildren16", Culture); }
    }

    internal static Bitmap EqualWithChildren32
    {
      get { return (Bitmap)ResourceManager.GetObject("EqualWithChildren32", Culture); }
    }
  }
}
