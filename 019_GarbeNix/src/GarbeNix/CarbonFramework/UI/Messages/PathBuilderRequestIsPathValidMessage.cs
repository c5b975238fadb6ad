/*
 * Message asking whether the current path is valid. The answer returns through the SetPathValid
 * callback, together with a warning flag.
 */
using System;

namespace GarbeNix.CarbonFramework.UI.Messages
{
  public class PathBuilderRequestIsPathValidMessage
  {
    public Action<bool> SetPathValid { get; private set; }

    public bool ShowWarningOnInvalidPath { get; private set; }

    public PathBuilderRequestIsPathValidMessage(Action<bool> setIsPathValid, bool showWarningOnInvalidPath)
    {
      SetPathValid = setIsPathValid;
      ShowWarningOnInvalidPath = showWarningOnInvalidPath;
    }
  }
}
