/*
 * Named component carrying an INotifiableList of ICoverageTarget entries.
 */
namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ICoverageTargetContainer : INamedComponent
	{
		INotifiableList<ICoverageTarget> CoverageTargets { get; }
	}
}
