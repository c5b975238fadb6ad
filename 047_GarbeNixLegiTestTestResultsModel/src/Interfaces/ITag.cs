/*
 * A tag with its id and name.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITag
    {
        Int64 Id { get; set; }
     
        String TagName { get; set; }
    }
}
