/*
 * Name-value property tied to a grid assert, which can nest further properties through Values.
 */
using System;
using System.Collections.Generic;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface IGridProperty
    {
        String Name { get; set; }
     
        String Value { get; set; }
     
        String GridAssertId { get; set; }
     
        IEnumerable<IGridProperty> Values { get; set; }
    }
}
