namespace GarbeNix.LegiTest.VsExtension.Messages
{
  /// <summary>
  /// Message event indicating that the editor window pane should be shown
  /// </summary>
  internal sealed class ShowEditorPaneMessage
    {
    }
}
