/*
 * Tag record: a numeric id and its name.
 */
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class Tag : ITag
	{
		public virtual long Id { get; set; }

 		public virtual string TagName { get; set; }
	}
}
