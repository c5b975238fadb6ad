/*
 * Record for a testable object: id, optional context Guid, path, status, partial flag, run date
 * and time, and a test object id.
 */
using System;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.TestResults.Models.Helper;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class TestableObject : ITestableObject, ICoverageTargetState
	{
		public virtual long Id { get; set; }

 		public virtual Guid? ContextId { get; set; }

 		public virtual string Path { get; set; }

 		public virtual TestObjectStatus Status { get; set; }

 		public virtual bool IsPartial { get; set; }

 		public virtual DateTime RunDateTime { get; set; }

		public virtual long TestObjectId { get; set; }
	}
}
