namespace GarbeNix.LegiTest.HostIntegration {
  /// <summary>
  /// Names of the parameters that carry the server address and the switch for publishing results.
  /// </summary>
  public static class ApiClientParameters {
    /// <summary>
    /// Gets the name of the server URL parameter.
    /// </summary>
    public const string ServerUrlParameterName = "LegiTestServerUrl";
    /// <summary>
    /// Gets the name of the publish results parameter.
    /// </summary>
    public const string PublishResultsParameterName = "PublishResultsToLegiTestServer";
  }
}
