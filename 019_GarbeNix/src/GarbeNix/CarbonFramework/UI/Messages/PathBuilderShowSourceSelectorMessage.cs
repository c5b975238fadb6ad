/*
 * Message with no payload; its type alone asks for the source selector.
 */
namespace GarbeNix.CarbonFramework.UI.Messages
{
  public class PathBuilderShowSourceSelectorMessage
  {       
    public PathBuilderShowSourceSelectorMessage()    
    {      
    }
  }
}
