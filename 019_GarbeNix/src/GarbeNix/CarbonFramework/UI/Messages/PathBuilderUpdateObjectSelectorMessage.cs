/*
 * Message carrying the current root node model that the object selector should update from.
 */
using GarbeNix.CarbonFramework.UI.Wrappers;

namespace GarbeNix.CarbonFramework.UI.Messages
{
  public class PathBuilderUpdateObjectSelectorMessage
  {
    public PathBuilderObjectNodeModel CurrentRootNode { get; private set; }

    public PathBuilderUpdateObjectSelectorMessage(PathBuilderObjectNodeModel currentRootNode)
    {
      CurrentRootNode = currentRootNode;
    }
  }
}
