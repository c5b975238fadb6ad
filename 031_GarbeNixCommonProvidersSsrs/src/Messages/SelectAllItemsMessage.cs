namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information needed to trigger a message to check all report items.
    /// </summary>
    public class SelectAllItemsMessage {
    }
}
