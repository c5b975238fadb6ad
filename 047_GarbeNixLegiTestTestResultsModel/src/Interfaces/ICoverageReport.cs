/*
 * Coverage report header: id, name, user, and whether it is shown as a tree.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ICoverageReport
    {
        Int64 Id { get; set; }
     
        String Name { get; set; }
     
        String User { get; set; }
     
        Boolean IsTreeView { get; set; }
    }
}
