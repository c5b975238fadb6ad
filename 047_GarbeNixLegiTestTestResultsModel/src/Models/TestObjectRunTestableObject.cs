/*
 * Links a test run id to a testable object, given by context Guid and path, with its own id.
 */
using System;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class TestObjectRunTestableObject : ITestObjectRunTestableObject
	{
		public virtual long Id { get; set; }

 		public virtual long TestRunId { get; set; }

 		public virtual Guid ContextId { get; set; }

		public virtual string Path { get; set; }
	}
}
