/*
 * Declares a renderer whose only member is an empty constructor.
 */
namespace App
{
    internal class Ssis2012PackageRenderer : PackageRendererBase
    {
		public Ssis2012PackageRenderer()
		{
		}
    }
}
