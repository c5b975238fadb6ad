namespace GarbeNix.LegiTest.VsExtension.Messages
{
  /// <summary>
  /// Sent when the Add... toolbar button is clicked.
  /// </summary>
  public sealed class AddItemRequestedMessage
    {
    }
}
