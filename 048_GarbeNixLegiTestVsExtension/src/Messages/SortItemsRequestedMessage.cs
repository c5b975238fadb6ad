namespace GarbeNix.LegiTest.VsExtension.Messages
{
  using GarbeNix.LegiTest.Core.Enums;

  /// <summary>
  /// Message used to sort selected elements
  /// </summary>
  public sealed class SortItemsRequestedMessage
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="SortItemsRequestedMessage"/> class.
    /// </summary>
    /// <param name="sortKind">Kind of the sort.</param>
    public SortItemsRequestedMessage(SortKind sortKind)
    {
      this.SortKind = sortKind;
    }


    /// <summary>
    /// Gets the kind of the sort.
    /// </summary>
    /// <value>The kind of the sort.</value>
    public SortKind SortKind { get; private set; }
  }
}
