/*
 * Message text tied to a test object run and to a message type by numeric ids.
 */
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class TestMessage : ITestMessage
	{
		public virtual long Id { get; set; }

 		public virtual long MessageTypeId { get; set; }

 		public virtual long TestObjectRunId { get; set; }

		public virtual string Message { get; set; }
	}
}
