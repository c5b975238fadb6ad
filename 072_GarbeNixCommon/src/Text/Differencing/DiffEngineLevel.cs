namespace GarbeNix.Common.Text.Differencing
{
	/// <summary>
	/// Describes which diff adjustments algorithm to use.
	/// </summary>
	public enum DiffEngineLevel
	{
		/// <summary>
		/// a fast way to determine the differences in text
		/// </summary>
		FastImperfect,
		/// <summary>
		/// a more advanced difference engine
		/// </summary>
		Medium,
		/// <summary>
		/// the slowest diff engine which gives the perfect diff aligment
		/// </summary>
		SlowPerfect
	}

	/// <summary>
	/// Kind of change in a diff span, read from source to destination.
	/// </summary>
	public enum DiffResultSpanStatus
	{
		/// <summary>
		/// Indicates no change. Corresponding lines are equal.
		/// </summary>
		NoChange,
		/// <summary>
		/// Indicates corresponding lines are not equal.
		/// </summary>
		Replace,
		/// <summary>
		/// Indicates a line in the source is a extra.
		/// </summary>
		DeleteSource,
		/// <summary>
		/// Indicates a line in the destination is a extra.
		/// </summary>
		AddDestination
	}
	
	/// <summary>
	/// A signed value: positive means matched, negative means no match or unknown, and 0 means not
	/// yet set.
	/// </summary>
	public enum DiffStatus
	{
		None = 0,
		Matched = 0x01,
		NoMatch = -0x01,
		Unknown = -0x02
	}
}
