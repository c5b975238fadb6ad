namespace GarbeNix.LegiTest.VsExtension.Models
{
  using System.Runtime.InteropServices;
  using System.Windows.Media;

  using GarbeNix.LegiTest.Core.Helper;

  /// <summary>
  /// Container for test suite parameters.
  /// </summary>
  [ComVisible(false)]
  public class ParametersNode : TestSuiteSupplementalNode
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="ParametersNode"/> class.
    /// </summary>
    public ParametersNode()
      : base(
        Resources.ParametersNode_ParametersNode_Parameters, 
        Resources.ParametersNode_ParametersNode_test_suite_parameter_configuration, 
        Geometry.Parse(
          "M15.660,23.594L32.000,23.594 32.000,25.594 15.660,25.594z M15.587,16.801L31.925,16.801 31.925,18.801 15.587,18.801z M12.224,14.128L13.670,15.509 5.448,24.113 0,18.412 1.446,17.031 5.448,21.218z M15.587,9.889L31.925,9.889 31.925,11.889 15.587,11.889z M15.587,2.976L31.926,2.976 31.926,4.976 15.587,4.976z M12.224,0L13.670,1.380 5.448,9.984 0,4.283 1.446,2.902 5.448,7.089z"))
    {
    }
  }
}
