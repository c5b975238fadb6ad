namespace GarbeNix.LegiTest.VsExtension.Models
{
  using System.Runtime.InteropServices;
  using System.Windows.Media;

  using GarbeNix.LegiTest.Core.Helper;

  /// <summary>
  /// Container for System Coverage reports.
  /// </summary>
  [ComVisible(false)]
  public class SystemCoverageReportsNode : TestSuiteSupplementalNode
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="SystemCoverageReportsNode"/> class.
    /// </summary>
    public SystemCoverageReportsNode()
      : base(
        Resources.SystemCoverageReportsNode_SystemCoverageReportsNode_Reports, 
        Resources.SystemCoverageReportsNode_SystemCoverageReportsNode_system_coverage_reports, 
        Geometry.Parse(
          "M3.489,0L8.174,0C8.672,0,9.072,0.399,9.072,0.897L9.072,24.522 9.072,24.822 12.760,24.822 12.760,24.522 12.760,9.470C12.760,8.972,13.159,8.572,13.656,8.572L18.343,8.572C18.841,8.572,19.239,8.972,19.239,9.470L19.239,24.522 19.239,24.822 22.629,24.822 22.629,24.522 22.629,15.451C22.629,14.953,23.028,14.555,23.526,14.555L28.212,14.555C28.710,14.555,29.109,14.953,29.109,15.451L29.109,24.522 29.109,24.822 31.302,24.822C31.701,24.822 32,25.421 32,26.218 32,27.016 31.701,27.613 31.302,27.613L0.697,27.613C0.299,27.613 0,27.016 0,26.218 0,25.421 0.299,24.822 0.697,24.822L2.592,24.822 2.592,24.522 2.592,0.897C2.592,0.399,2.990,0,3.489,0z"))
    {
    }
  }
}
