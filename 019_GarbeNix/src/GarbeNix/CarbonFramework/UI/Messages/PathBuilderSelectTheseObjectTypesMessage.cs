/*
 * Message naming the object types to select, and saying whether to clear the current selection.
 */
using System.Collections.Generic;

namespace GarbeNix.CarbonFramework.UI.Messages
{
  public class PathBuilderSelectTheseObjectTypesMessage
  {
    public IEnumerable<string> ObjectTypes { get; private set; }
    public bool ClearCurrentSelection { get; private set; }

    public PathBuilderSelectTheseObjectTypesMessage(IEnumerable<string> objectTypes)
    {
      // This constructor leaves ClearCurrentSelection at its default value, false.
      ObjectTypes = objectTypes;      
    }

    public PathBuilderSelectTheseObjectTypesMessage(IEnumerable<string> objectTypes, bool clearCurrentSelection)
    {
      ObjectTypes = objectTypes;
      ClearCurrentSelection = clearCurrentSelection;
    }
  }
}
