using System;

namespace GarbeNix.LegiTest.HostIntegration.Models {
  /// <summary>
  /// Links one tracked test context to an object path touched while that context ran.
  /// </summary>
  public class TestObjectCoveredItemModel {
    /// <summary>
    /// Gets or sets the context identifier. This identifies the dynamic test context that is being tracked.
    /// </summary>
    /// <value>The context identifier.</value>
    public Guid ContextId { get; set; }
    /// <summary>
    /// Gets or sets object identified as touched during execution of the related Test Case execution.
    /// </summary>
    /// <value>The name of the object.</value>
    public string Path { get; set; }
  }
}
