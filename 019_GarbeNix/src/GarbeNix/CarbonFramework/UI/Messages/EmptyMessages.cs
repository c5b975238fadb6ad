namespace GarbeNix.CarbonFramework.UI.Messages
{
  /// <summary>
  /// Message with no payload: the filter selection page asks to go back to the type selection page.
  /// </summary>
  public class ShowTypeSelectionMessage
  {
  }

  /// <summary>
  /// Message with no payload: the path builder view collapses its browser tree.
  /// </summary>
  public class ResetBrowserTreeMessage
  {
  }

  /// <summary>
  /// Message with no payload: a page of the filter window was cancelled.
  /// </summary>
  public class FilterPageCancelledMessage
  {
  }
}
