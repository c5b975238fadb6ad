/*
 * Plain record for a coverage report: an id, a name, a user string and a flag choosing tree view.
 */
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class CoverageReport : ICoverageReport
	{
		public virtual long Id { get; set; }

 		public virtual string Name { get; set; }

		public virtual string User { get; set; }

		public virtual bool IsTreeView { get; set; }
	}
}
