/*
 * Holds an input, a virtual input and a virtual input column as one settable object. Nothing links
 * the three values or checks them against each other.
 */
using vi = Microsoft.SqlServer.Dts.Pipeline.Wrapper;


namespace GarbeNix.TaskFactory.Components.UI.Destinations.Xml
{
    class FindVirtualInputResult
    {
        public vi.IDTSInput100 Input
        {
            get;
            set;
        }

        public vi.IDTSVirtualInput100 VirtualInput
        {
            get;
            set;
        }

        public vi.IDTSVirtualInputColumn100 VirtualInputColumn
        {
            get;
            set;
        }
    }
}
