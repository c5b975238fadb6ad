/*
 * Says which way a wizard page change moves: forward or backward.
 */
namespace GarbeNix.UI.Events {
	public enum WizardPageChangeDirection {
		Forward = 0,
		Backward = 1
    }
}
