namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information needed to trigger the webservice settings to be shown after an error is encountered.
    /// </summary>
    public class ShowWebServiceSettingsMessage {
    }
}
