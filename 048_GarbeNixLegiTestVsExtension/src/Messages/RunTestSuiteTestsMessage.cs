namespace GarbeNix.LegiTest.VsExtension.Messages
{
  /// <summary>
  /// Sent when a test suite should be run
  /// </summary>
  public sealed class RunTestSuiteTestsMessage
    {
    }
}
