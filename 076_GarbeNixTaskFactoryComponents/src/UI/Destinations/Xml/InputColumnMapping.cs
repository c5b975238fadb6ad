/*
 * Pairs a parent ID string and a child ID string with a mapping list; nothing validates or links
 * them.
 */
using System;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Xml
{
  internal class InputColumnMapping
  {
    public String ParentID { get; set; }
    public String ChildID { get; set; }
    public ZENMEFEN.TaskFactory.DimensionMerge.DtsMappingSurfaceControlWrapper.MappingList MappingsList { get; set; }
  }
}
