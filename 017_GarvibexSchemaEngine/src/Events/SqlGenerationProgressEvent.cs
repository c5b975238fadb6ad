#region

using GarbeNix.Common.Events;

#endregion

namespace Garvibex.SchemaEngine.Events
{
  /// <summary>
  /// SQL script generation progress event
  /// </summary>
  public class SqlGenerationProgressEvent : ProgressEvent
  {
    /// <summary>
    /// Initializes the event
    /// </summary>
    /// <param name="itemsComplete">Items completed</param>
    /// <param name="totalItems">Total items</param>
    /// <param name="itemName">Current item name</param>
    public SqlGenerationProgressEvent(int itemsComplete, int totalItems, string itemName)
      : base(itemsComplete, totalItems, itemName)
    {
    }
  }
}
