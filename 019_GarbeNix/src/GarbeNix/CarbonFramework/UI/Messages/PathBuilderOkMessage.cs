/*
 * Message with no payload; its type alone signals the event.
 */
namespace GarbeNix.CarbonFramework.UI.Messages
{
  public class PathBuilderOkMessage
  {
    public PathBuilderOkMessage()
    { }
  }
}
