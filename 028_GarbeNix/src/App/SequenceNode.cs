namespace App
{
    /// <summary>
    /// Adds no members of its own, so all behaviour comes from PackageRendererBase.
    /// </summary>
    internal class SequenceNode : PackageRendererBase
    {
		public SequenceNode()
		{
		}
    }
}
