/*
 * Bundles an SSIS pipeline input, a virtual input and a virtual input column into one value;
 * nothing links or checks the three.
 */
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Xml
{
  internal class FindVirtualInputResult
  {
    public IDTSInput100 Input { get; set; }
    public IDTSVirtualInput100 VirtualInput { get; set; }
    public IDTSVirtualInputColumn100 VirtualInputColumn { get; set; }
  }
}
