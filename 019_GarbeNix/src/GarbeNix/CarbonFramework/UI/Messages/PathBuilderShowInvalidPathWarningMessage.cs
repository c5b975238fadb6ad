/*
 * Message asking for an invalid-path warning; its callback receives the boolean outcome.
 */
using System;

namespace GarbeNix.CarbonFramework.UI.Messages
{
  public class PathBuilderShowInvalidPathWarningMessage
  {
    public Action<bool> SetResult { get; private set; }

    public PathBuilderShowInvalidPathWarningMessage(Action<bool> setResult)
    {
      SetResult = setResult;
    }
  }
}
