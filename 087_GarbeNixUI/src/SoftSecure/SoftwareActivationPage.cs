namespace GarbeNix.UI.SoftSecure
{
    /// <summary>
    /// Provides a basic outline of the number of different pages that can be selected in software activation.
    /// </summary>
    public enum SoftwareActivationPage
    {
        /// <summary>
        /// Pages of the activation wizard. The last two are terminal outcomes.
        /// </summary>
        ChooseMethod,
        EnterActivationKey,
        EnterManualActivationDetails,
        EnterUserNameDetails,
        ActivationChoice,
        ActivationComplete,
        ActivationFailed
    }
}
