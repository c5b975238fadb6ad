#region

using GarbeNix.Common.Events;

#endregion

namespace Garvibex.SchemaEngine.Events
{
  /// <summary>
  /// SQL generation completion event
  /// </summary>
  public class SqlGenerationCompleteEvent : CompletionEvent
  {
    /// <summary>
    /// Initializes the event
    /// </summary>
    /// <param name="itemsGenerated">Number of scripts generated</param>
    public SqlGenerationCompleteEvent(int itemsGenerated)
      : base(itemsGenerated)
    {
    }
  }
}
