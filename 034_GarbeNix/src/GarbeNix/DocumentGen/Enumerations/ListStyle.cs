namespace GarbeNix.DocumentGen.Enumerations
{
	/// <summary>
	/// Specifies the style of a list.
	/// </summary>
	public enum ListStyle
	{
		/// <summary>
		/// The list has no special formatting.
		/// </summary>
		None,

		/// <summary>
		/// The list has an unordered format.
		/// </summary>
		Unordered,

		/// <summary>
		/// The list has an ordered format.
		/// </summary>
		Ordered
	}
}
