/*
 * Pass, fail, inconclusive and not-covered counts stored for one coverage report item, referenced
 * through CoverageReportItemId. Nothing checks the counts against each other.
 */
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class CoverageReportItemData : ICoverageReportItemData
	{
		public virtual long Id { get; set; }

 		public virtual long CoverageReportItemId { get; set; }

 		public virtual int Pass { get; set; }

 		public virtual int Fail { get; set; }

 		public virtual int Inconclusive { get; set; }

		public virtual int NotCovered { get; set; }
	}
}
