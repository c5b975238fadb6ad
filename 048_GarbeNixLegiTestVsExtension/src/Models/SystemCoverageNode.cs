namespace GarbeNix.LegiTest.VsExtension.Models
{
  #region Using Directives

  using System.Runtime.InteropServices;
  using System.Windows.Media;

  using GarbeNix.LegiTest.Core.Helper;

  #endregion

  /// <summary>
  /// Container "node" for system coverage configuration in the test suite designer.
  /// </summary>
  [ComVisible(false)]
  public class SystemCoverageNode : TestSuiteSupplementalNode
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="SystemCoverageNode"/> class.
    /// </summary>
    public SystemCoverageNode()
      : base(
        Resources.SystemCoverageNode_SystemCoverageNode_System_Coverage, 
        Resources.SystemCoverageNode_SystemCoverageNode_system_coverage_configuration,
        Geometry.Parse("M17.59,1.69L17.59,14.39 30.29,14.39C29.59,7.69,24.29,2.39,17.59,1.69z M13.19,0.29L13.19,18.89 14.5,18.89 31.79,18.89C30.39,26.30 23.89,31.99 16,31.99 7.19,31.99 0,24.80 0,16.00 0,8.10 5.69,1.59 13.19,0.29z M16,0C24.79,-2.07E-08,32,7.19,32,16.00L16,16.00z"))
    {
      // The coverage node always starts with exactly one child, the reports node, so every
      // instance shows a reports entry beneath it.
      this.Children.Add(new SystemCoverageReportsNode());
    }
  }
}
