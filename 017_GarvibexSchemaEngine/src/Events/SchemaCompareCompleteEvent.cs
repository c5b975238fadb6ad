#region

using GarbeNix.Common.Events;

#endregion

namespace Garvibex.SchemaEngine.Events
{
  /// <summary>
  /// Schema snapshot comparison completion event
  /// </summary>
  public class SchemaCompareCompleteEvent : CompletionEvent
  {
    /// <summary>
    /// Initializes the event
    /// </summary>
    /// <param name="itemsGenerated">Number of objects compared</param>
    public SchemaCompareCompleteEvent(int itemsGenerated)
      : base(itemsGenerated)
    {
    }
  }
}
