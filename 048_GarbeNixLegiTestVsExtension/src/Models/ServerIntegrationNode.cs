namespace GarbeNix.LegiTest.VsExtension.Models
{
  using System.Runtime.InteropServices;
  using System.Windows.Media;

  using GarbeNix.LegiTest.Core.Helper;

  /// <summary>
  /// Container for test suite server integration configurations.
  /// </summary>
  [ComVisible(false)]
  public class ServerIntegrationNode : TestSuiteSupplementalNode
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="ServerIntegrationNode"/> class.
    /// </summary>
    public ServerIntegrationNode()
      : base(
        Resources.ServerIntegrationNode_ServerIntegrationNode_Server_Integration, 
        Resources.ServerIntegrationNode_ServerIntegrationNode_server_integration_configuration, 
        Geometry.Parse(
          "M19.99,2.00C17.21,2.00,14.69,4.40,14.69,7.04L12.50,7.04C12.50,7.04 12.50,7.03 12.50,7.03 12.11,5.72 10.66,4.97 9.19,5.33 7.48,5.76 7.25,7.61 7.27,8.68L7.19,8.68 7.19,8.76C4.43,8.76 2.18,10.82 2.18,13.36 2.18,15.88 4.41,17.94 7.16,17.95L13.48,17.95 13.48,17.95 20.02,17.94 20.02,17.93 25.37,17.94 25.37,17.93C28.02,17.93 29.80,16.15 29.80,13.49 29.80,10.83 27.65,8.67 25.01,8.67L25.01,6.85C24.90,4.52,22.88,2.00,19.99,2.00z M19.99,0C23.91,1.23E-07,27.22,3.22,27.22,7.04L27.21,7.04C29.98,7.95 31.99,10.48 31.99,13.49 31.99,17.11 29.37,19.74 25.73,19.91L25.73,19.94 20.01,19.93 20.01,19.93 13.48,19.96 7.19,19.96 7.19,19.96C7.18,19.96,7.17,19.96,7.16,19.96L6.91,19.96 6.91,19.94C3.08,19.80 0,16.91 0,13.36 0,10.33 2.23,7.81 5.25,7.03 5.67,5.15 6.86,3.83 8.63,3.39 10.29,2.98 11.95,3.38 13.13,4.32 14.31,1.83 17.01,1.23E-07 19.99,0z"))
    {
    }
  }
}
