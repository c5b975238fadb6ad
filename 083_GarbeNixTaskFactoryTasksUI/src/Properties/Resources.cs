using System.Globalization;
using System.Resources;

namespace GarbeNix.TaskFactory.Tasks.UI.Properties
{
    /// <summary>
    /// The editors' image table (Properties\Resources.resx).
    /// </summary>
    internal class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                return resourceMan ?? (resourceMan = new ResourceManager("GarbeNix.TaskFactory.Tasks.UI.Properties.Resources", typeof(Resources).Assembly));
            }
        }

        internal static CultureInfo Culture { get; set; }
    }
}
