/*
 * Join record linking a tag id to a test object id.
 */
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class TestObjectTag : ITestObjectTag
	{
		public virtual long Id { get; set; }

 		public virtual long TagId { get; set; }

		public virtual long TestObjectId { get; set; }
	}
}
