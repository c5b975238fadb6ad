using System.Globalization;
using System.Resources;

namespace GarbeNix.TaskFactory.Components.UI.Properties
{
    /// <summary>
    /// The editors' resource table. The first commit has no images: it holds none, so an editor asking for one
    /// (GetObject) gets null and shows no picture.
    /// </summary>
    internal class Resources
    {
        private static ResourceManager _resourceManager;

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (_resourceManager == null)
                {
                    _resourceManager = new ResourceManager("GarbeNix.TaskFactory.Components.UI.Properties.Resources", typeof(Resources).Assembly);
                }

                return _resourceManager;
            }
        }

        internal static CultureInfo Culture { get; set; }

        /// <summary>The Dynamics CRM destination editor's header image (DynamicsDestinationForm).</summary>
        internal static System.Drawing.Bitmap DynamicsDestination => (System.Drawing.Bitmap)ResourceManager.GetObject("DynamicsDestination", Culture);
    }
}
