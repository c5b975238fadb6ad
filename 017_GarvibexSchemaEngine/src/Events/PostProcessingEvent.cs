#region

using GarbeNix.Common.Events;

#endregion

namespace Garvibex.SchemaEngine.Events
{
  /// <summary>
  /// Post-processing event
  /// </summary>
  public class PostProcessingEvent : DescriptionEvent
  {
    /// <summary>
    /// Initializes the event
    /// </summary>
    /// <param name="description">Description</param>
    public PostProcessingEvent(string description)
      : base(description)
    {
    }
  }
}
