#region

using GarbeNix.Common.Events;

#endregion

namespace Garvibex.SchemaEngine.Events
{
  /// <summary>
  /// Schema data object reading progress event class
  /// </summary>
  public class SchemaReadProgressEvent : ProgressEvent
  {
    /// <summary>
    /// Initializes the event
    /// </summary>
    /// <param name="itemsComplete">Number of objects read</param>
    /// <param name="totalItems">Total number of objects</param>
    /// <param name="itemName">Name of object being generated</param>
    public SchemaReadProgressEvent(int itemsComplete, int totalItems, string itemName)
      : base(itemsComplete, totalItems, itemName)
    {
    }
  }
}
