using GarbeNix.Common.Providers.Ssrs.Enums;
namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information necessary to update the control options in the view based upon the selected item.
    /// </summary>
    public class ApplicationSettingsMessage {
        /// <summary>
        ///     Gets or sets the control state that indicates which buttons, icons and messages should be available to the user.
        /// </summary>
        public ControlState ControlState { get; set; }
    }
}
