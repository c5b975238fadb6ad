namespace GarbeNix.UI.Lists
{
	/// <summary>
	/// Expanded or folded state of a list group.
	/// </summary>
	public enum GroupState
	{
        /// <summary>
        /// The group is visible, exposing its underlying items.
        /// </summary>
		Expanded = 0,
        /// <summary>
        /// The group is hidden, simply exposing its title.
        /// </summary>
		Folded = 1
	}
}
