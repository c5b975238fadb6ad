using GarbeNix.UI.Properties;

namespace ActivityLogs
{
    /// <summary>
    /// The images and layout strings of <see cref="ResourcesExtended"/> (same names, same resource),
    /// under the name the activity windows and the exception dialog use.
    /// </summary>
    internal class ImageResources : ResourcesExtended
    {
    }
}
