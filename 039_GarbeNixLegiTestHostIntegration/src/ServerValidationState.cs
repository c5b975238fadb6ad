/*
 * Lists server check results: none, success, no connection, or credentials needed.
 */
namespace GarbeNix.LegiTest.HostIntegration {
  public enum ServerValidationState {
    None = 0,
    Success = 1,
    CannotConnect = 2,
    CredentialsRequired = 3
  }
}
