/*
 * A covered item identified by a context Guid and a path string.
 */
using System;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class TestObjectCoveredItem : ITestObjectCoveredItem
	{
		public virtual Guid ContextId { get; set; }

		public virtual string Path { get; set; }
	}
}
