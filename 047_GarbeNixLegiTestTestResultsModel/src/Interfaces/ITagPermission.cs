/*
 * Whether a role is allowed or denied for a tag, recorded by role and tag ids.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITagPermission
    {
        Int64 Id { get; set; }
     
        Guid RoleId { get; set; }
     
        Int64 TagId { get; set; }
     
        Boolean IsAllowed { get; set; }
    }
}
