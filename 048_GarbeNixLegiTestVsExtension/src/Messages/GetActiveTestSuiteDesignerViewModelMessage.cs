namespace GarbeNix.LegiTest.VsExtension.Messages
{
  using GarbeNix.LegiTest.VsExtension.ViewModels;

  /// <summary>
  /// Message used to retrieve the current designer view model (if an editor is active IN the document well)
  /// </summary>
  public sealed class GetActiveTestSuiteDesignerViewModelMessage
  {
    /// <summary>
    /// Gets or sets the active view model.
    /// </summary>
    /// <value>
    /// The active view model.
    /// </value>
    public TestSuiteDesignerViewModel ActiveViewModel { get; set; }
  }
}
