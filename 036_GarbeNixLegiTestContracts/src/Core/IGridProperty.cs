/*
 * Describes a named string value with an assertion id that can nest further properties of the same
 * shape.
 */
using System.Collections.Generic;

namespace GarbeNix.LegiTest.Contracts.Core
{
   public interface IGridProperty
   {
       string Name { get; set; }
       string Value { get; set; }
       string GridAssertId { get; set; }
       IEnumerable<IGridProperty> Values { get; set; }
   }
}
