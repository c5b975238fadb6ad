using GarbeNix.Common.Providers.Ssrs.Enums;
namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Recevies a finished message from any operation that is completed such as copy and report dependency process.
    /// </summary>
    public class OperationCompleteMessage {
        /// <summary>
        ///     Gets or sets the control state to use for screen enabling and disabling.
        /// </summary>
        /// <value>The current control state.</value>
        public ControlState ControlState { get; set; }
    }
}
