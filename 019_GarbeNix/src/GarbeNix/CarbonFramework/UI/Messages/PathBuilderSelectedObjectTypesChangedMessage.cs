/*
 * Message carrying the object types that are now selected; the sequence is stored as given.
 */
using System.Collections.Generic;

namespace GarbeNix.CarbonFramework.UI.Messages
{
  public class PathBuilderSelectedObjectTypesChangedMessage
  {       
    public IEnumerable<string> SelectedObjectTypes { get; private set; }
    
    public PathBuilderSelectedObjectTypesChangedMessage(IEnumerable<string> selectedObjectTypes)
    {
      SelectedObjectTypes = selectedObjectTypes;
    }
  }
}
