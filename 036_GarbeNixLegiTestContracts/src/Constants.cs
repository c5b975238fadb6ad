namespace GarbeNix.LegiTest.Contracts
{
	// ReSharper disable InconsistentNaming
	public static class Constants
	{
		/// <summary>
		/// Key under which a resolution window, measured in seconds, is looked up.
		/// </summary>
		public const string LegiTestResolutionWindowInSecondsKey = "LegiTestResolutionWindowInSeconds";
	}
	// ReSharper restore InconsistentNaming
}
