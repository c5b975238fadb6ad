/*
 * A string key and value attached to one test object run through TestObjectRunId, with its own id.
 */
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class TestKeyValuePair : ITestKeyValuePair
	{
		public virtual long Id { get; set; }

 		public virtual long TestObjectRunId { get; set; }

 		public virtual string Key { get; set; }

		public virtual string Value { get; set; }
	}
}
