/*
 * Value of a parameter by ParameterId. TestObjectRunId is nullable, so a value can exist without a
 * run.
 */
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class TestParameterValue : ITestParameterValue
	{
		public virtual long Id { get; set; }

 		public virtual long? TestObjectRunId { get; set; }

 		public virtual long ParameterId { get; set; }

		public virtual string Value { get; set; }
	}
}
