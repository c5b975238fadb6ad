/*
 * Search result giving an object's name, type and path, plus the solution item id.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ICarbonObjectSearchResult
    {
        String ObjectName { get; set; }
     
        String ObjectType { get; set; }
     
        String Path { get; set; }
     
        Guid SolutionItemId { get; set; }
    }
}
