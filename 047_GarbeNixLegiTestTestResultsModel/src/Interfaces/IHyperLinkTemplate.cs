/*
 * Hyperlink template text stored per test object and applied to a named column on one comparison
 * side.
 */
using System;
using GarbeNix.LegiTest.TestResults.Models.Models;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface IHyperLinkTemplate
    {
        Int64 Id { get; set; }
     
        Int64 TestObjectId { get; set; }
     
        String Template { get; set; }
     
        ComparisonSide Side { get; set; }
     
        String ColumnName { get; set; }
    }
}
