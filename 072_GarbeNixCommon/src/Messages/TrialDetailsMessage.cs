/*
 * Carries how many trial items remain.
 */
namespace GarbeNix.Common.Messages {
    public class TrialDetailsMessage {
        public TrialDetailsMessage(int numberOfItemsLeft) {
            // Counts below 1 are clamped to 0: for example, -3 becomes 0, while 5 stays 5.
            NumberOfItemsLeft = numberOfItemsLeft >= 1 ? numberOfItemsLeft : 0;
        }

        public int NumberOfItemsLeft { get; private set; }
    }
}
