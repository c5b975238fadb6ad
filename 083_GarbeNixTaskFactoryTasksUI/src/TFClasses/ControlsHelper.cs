using System.IO;
using System.Reflection;
using System.Windows.Media.Imaging;

namespace GarbeNix.TaskFactory.Tasks.UI.TFClasses
{
    public static class ControlsHelper
    {
        /// <summary>
        /// The version in this assembly's name (GarbeNix.TaskFactory.Tasks140.UI), which the views' pack URIs
        /// are built from.
        /// </summary>
        public static string GetVersionNumber()
        {
            return "140";
        }

        /// <summary>
        /// The path is the full manifest resource name, including the default namespace prefix.
        /// </summary>
        public static BitmapImage GetImageFromResources(string path)
        {
            Stream stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(path);
            var image = new BitmapImage();
            image.BeginInit();
            image.StreamSource = stream;
            image.EndInit();
            return image;
        }

        public static BitmapFrame GetIconFromResources(string path)
        {
            Stream stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(path);
            return BitmapFrame.Create(stream);
        }
    }
}
