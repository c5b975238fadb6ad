/*
 * A named, typed parameter value belonging to the item identified by OwningUniqueId.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ILegitestParameter
    {
        String Name { get; set; }
     
        String Type { get; set; }
     
        String Value { get; set; }
     
        Guid OwningUniqueId { get; set; }
    }
}
