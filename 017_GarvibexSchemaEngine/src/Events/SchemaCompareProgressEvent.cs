#region

using GarbeNix.Common.Events;

#endregion

namespace Garvibex.SchemaEngine.Events
{
  /// <summary>
  /// Schema data object comparison progress event class
  /// </summary>
  public class SchemaCompareProgressEvent : ProgressEvent
  {
    /// <summary>
    /// Initializes the event
    /// </summary>
    /// <param name="itemsComplete">Number of objects compared</param>
    /// <param name="totalItems">Total number of objects</param>
    /// <param name="itemName">Name of object being compared</param>
    public SchemaCompareProgressEvent(int itemsComplete, int totalItems, string itemName)
      : base(itemsComplete, totalItems, itemName)
    {
    }
  }
}
