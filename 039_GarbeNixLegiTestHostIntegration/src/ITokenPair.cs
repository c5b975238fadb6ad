/*
 * Exposes an access token and a refresh token as read-only strings.
 */
using System;

namespace GarbeNix.LegiTest.HostIntegration {
  public interface ITokenPair {
    String AccessToken { get; }
    String RefreshToken { get; }
  }
}
