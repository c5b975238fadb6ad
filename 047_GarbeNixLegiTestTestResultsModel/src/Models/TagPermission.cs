/*
 * Links a role, given by Guid, to a tag id, with a flag saying whether that role is allowed.
 */
using System;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
	public class TagPermission : ITagPermission
	{
		public virtual long Id { get; set; }

 		public virtual Guid RoleId { get; set; }

 		public virtual long TagId { get; set; }

		public virtual bool IsAllowed { get; set; }
	}
}
