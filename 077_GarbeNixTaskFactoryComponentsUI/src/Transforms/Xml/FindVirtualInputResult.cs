using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.Xml
{    
    /// <summary>
    /// Provides properties set by the FindVirtualInput method.
    /// </summary>
    class FindVirtualInputResult
    {
        /// <summary>
        /// Gets or sets the result of the search. A null result
        /// indicated not found. 
        /// </summary>
        public IDTSInput100 Input { get; set; }

        /// <summary>
        /// Gets or sets the IDTSVirtualInput100 interface on the input
        /// for the column defined in the query.
        /// </summary>
        /// <remarks>
        /// Can return a null value indicating that the parent input
        /// is not a virtual input.
        /// </remarks>
        public IDTSVirtualInput100 VirtualInput { get; set; }

        /// <summary>
        /// Gets or sets the virtual input column that matches the XQL query.
        /// </summary>
        /// <remarks>
        /// Can return a null value indicating that the parent input
        /// is not a virtual input or the args.XQL string was null
        /// or empty.
        /// </remarks>
        public IDTSVirtualInputColumn100 VirtualInputColumn { get; set; }
    }
}
