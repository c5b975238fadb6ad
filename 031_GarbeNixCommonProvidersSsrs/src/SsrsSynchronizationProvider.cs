namespace GarbeNix.Common.Providers.Ssrs
{
	using GarbeNix.CarbonFramework;

	/// <summary>
	/// SSRS synchronization provider.
	/// </summary>
	internal class SsrsSynchronizationProvider : ISynchronizationProvider
	{
	}
}
