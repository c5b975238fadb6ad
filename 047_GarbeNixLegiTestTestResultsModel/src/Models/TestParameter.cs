/*
 * Parameter name declared for a test object, with its own id and TestObjectId.
 */
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class TestParameter : ITestParameter
	{
		public virtual long Id { get; set; }

 		public virtual long TestObjectId { get; set; }

		public virtual string ParameterName { get; set; }
	}
}
