/*
 * Lets WPF windows load an icon from an embedded resource; path is the full manifest resource
 * name.
 */
using System.IO;
using System.Reflection;
using System.Windows;
using System.Windows.Media.Imaging;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI
{
    public class BaseWindow : Window
    {
        protected BitmapFrame GetIconFromResources(string path)
        {
            return BitmapFrame.Create(Assembly.GetExecutingAssembly().GetManifestResourceStream(path));
        }
    }
}
