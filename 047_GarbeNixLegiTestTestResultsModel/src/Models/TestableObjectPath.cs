/*
 * An object path string with its id.
 */
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class TestableObjectPath : ITestableObjectPath
	{
		public virtual long Id { get; set; }

		public virtual string ObjectPath { get; set; }
	}
}
