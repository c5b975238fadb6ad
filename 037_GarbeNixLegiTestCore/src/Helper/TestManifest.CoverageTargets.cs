using System.Linq;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Helper
{
	public partial class TestManifest {
		/// <summary>
		/// Records a copy of the container's coverage targets under its id; containers without targets get no entry.
		/// </summary>
		private void AddCoverageTargets<T>(T item)
			where T : ICoverageTargetContainer {
			if (item.CoverageTargets.Any()) {
				CoverageTargets[item.UniqueId] = item.CoverageTargets.Select(x => x.Clone()).ToList();
			}
		}
	}
}
