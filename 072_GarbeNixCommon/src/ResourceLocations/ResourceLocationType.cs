namespace GarbeNix.Common.ResourceLocations
{
	/// <summary>
	/// Allows a developer to strongly type the location selection
	/// </summary>
	public enum ResourceLocationType
	{
		/// <summary>
		/// A local file
		/// </summary>
		SsrsFileLocation,
		/// <summary>
		/// Web location
		/// </summary>
		SsrsWebLocation,
		/// <summary>
		/// Values without summaries follow declaration order like the rest; the position of each
		/// entry sets its numeric value, so new ones belong at the end.
		/// </summary>
		SsisFileLocation,
		SsisPackageStoreLocation,
		SsisMsdbLocation,
		SsisCatalogLocation,
		SqlServerServerLocation,
		SsasLocation,
		/// <summary>
		/// A local file
		/// </summary>
		OpenXmlFileLocation,
		/// <summary>
		/// A web location
		/// </summary>
		OpenXmlWebLocation
	}
}
