using GarbeNix.Common.Providers.Ssrs.Enums;
using GarbeNix.Common.Providers.Ssrs.Models;
namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information needed to connect to the webservices for validation.
    /// </summary>
    public class ConnectToWebServiceMessage {
        /// <summary>
        ///     Gets or sets the control state to capture what should be put in the status bar.
        /// </summary>
        public ControlState ControlState { get; set; }

        /// <summary>
        ///     Gets or sets the Webserver to consider.
        /// </summary>
        public Webserver Webserver { get; set; }
    }
}
