namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information needed to trigger setting focus on an item after a refresh.
    /// </summary>
    public class SetFocusToSelectedItemMessage {
        /// <summary>
        ///     Initializes a new instance of the <see cref="SetFocusToSelectedItemMessage"/> class.
        /// </summary>
        /// <param name="selectedItem">The selected item that needs to have focus.</param>
        public SetFocusToSelectedItemMessage(object selectedItem) {
            // The item is kept as an untyped object, so receivers must cast it to the type they
            // expect.
            this.SelectedItem = selectedItem;
        }

        /// <summary>
        ///     Gets the selected item that needs to have focus.
        /// </summary>
        public object SelectedItem { get; private set; }
    }
}
