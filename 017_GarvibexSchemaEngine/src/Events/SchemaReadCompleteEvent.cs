#region

using Garvibex.SchemaEngine.Container;
using GarbeNix.Common.Events;

#endregion

namespace Garvibex.SchemaEngine.Events
{
  /// <summary>
  /// Schema reading completion event
  /// </summary>
  public class SchemaReadCompleteEvent : CompletionEvent
  {
    /// <summary>
    /// The container that was read, handed on to whoever handles the completion.
    /// </summary>
    private readonly SchemaContainer _container;

    /// <summary>
    /// Initializes the event
    /// </summary>
    /// <param name="itemsGenerated">Number of objects read</param>
    /// <param name="container">Data source</param>
    public SchemaReadCompleteEvent(int itemsGenerated, SchemaContainer container)
      : base(itemsGenerated)
    {
      _container = container;
    }

    /// <summary>
    /// Retrieved data source
    /// </summary>
    public SchemaContainer Container
    {
      get
      {
        return _container;
      }
    }
  }
}
