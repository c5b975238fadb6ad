namespace GarbeNix.CarbonFramework.UI.Messages
{
  /// <summary>
  /// Message with no payload: the filter selection page asks to go back to the type selection page.
  /// </summary>
  public class ModuleStubA
  {
  }

  /// <summary>
  /// Message with no payload: the path builder view collapses its browser tree.
  /// </summary>
  public class ModuleStubC
  {
  }

  /// <summary>
  /// Message with no payload: a page of the filter window was cancelled.
  /// </summary>
  public class ModuleStubD
  {
  }
}
