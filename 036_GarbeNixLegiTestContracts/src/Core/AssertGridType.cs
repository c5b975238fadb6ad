namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Type description for individual assertion grids.
	/// </summary>
	public enum AssertGridType
	{
		/// <summary>
		/// Default value (0) when the grid type is not set.
		/// </summary>
		Unknown,
		Validation,
		Difference
	}
}
