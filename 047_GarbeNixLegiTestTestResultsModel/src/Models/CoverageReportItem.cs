/*
 * Record for one entry of a coverage report, linked back to it by CoverageReportId, with an
 * optional context id and the entry's path and name.
 */
using System;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class CoverageReportItem : ICoverageReportItem
	{
		public virtual long Id { get; set; }

 		public virtual long CoverageReportId { get; set; }

 		public virtual Guid? ContextId { get; set; }

 		public virtual string Path { get; set; }

		public virtual string Name { get; set; }
	}
}
