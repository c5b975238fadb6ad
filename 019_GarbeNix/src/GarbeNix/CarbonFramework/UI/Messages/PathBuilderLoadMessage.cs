/*
 * Message reporting whether a path builder load succeeded or failed.
 */
using GarbeNix.CarbonFramework.UI.Enums;

namespace GarbeNix.CarbonFramework.UI.Messages
{
  public class PathBuilderLoadMessage
  {
    public PathBuilderLoadMessageStatus Status { get; private set; }

    /// <summary>
    /// Instances come only from Failure and Success, so Status is always one of those two values.
    /// </summary>
    private PathBuilderLoadMessage()
    {
    }

    public static PathBuilderLoadMessage Failure()
    {
      return new PathBuilderLoadMessage { Status = PathBuilderLoadMessageStatus.Failure };
    }

    public static PathBuilderLoadMessage Success()
    {
      return new PathBuilderLoadMessage { Status = PathBuilderLoadMessageStatus.Success };
    }
  }
}
