/*
 * Join record linking a test object run to a testable object by their ids.
 */
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class TestableObjectHistory : ITestableObjectHistory
	{
		public virtual long Id { get; set; }

 		public virtual long TestObjectRunId { get; set; }

		public virtual long TestableObjectId { get; set; }
	}
}
