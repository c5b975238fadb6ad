/*
 * Holds one shared string constant naming the path builder channel.
 */
namespace GarbeNix.CarbonFramework.UI
{
    public static class Constants
    {
        public const string PathBuilderChannel = "PathBuilder";      

    }
}
