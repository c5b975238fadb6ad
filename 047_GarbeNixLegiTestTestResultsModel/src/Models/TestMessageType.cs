/*
 * Message type record: an id, a short type name and a description.
 */
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class TestMessageType : ITestMessageType
	{
		public virtual long Id { get; set; }

 		public virtual string TypeName { get; set; }

		public virtual string Description { get; set; }
	}
}
