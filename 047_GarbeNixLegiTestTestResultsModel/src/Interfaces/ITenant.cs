/*
 * A tenant identified by id, with a name and a lookup code.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITenant
    {
        Int64 Id { get; set; }
     
        String Name { get; set; }
     
        String LookupCode { get; set; }
    }
}
