namespace GarbeNix.LegiTest.VsExtension.Messages
{
  /// <summary>
  /// Message sent indicating that the toolbox visibility should be turned on
  /// </summary>
  internal sealed class ShowToolboxMessage
    {
    }
}
