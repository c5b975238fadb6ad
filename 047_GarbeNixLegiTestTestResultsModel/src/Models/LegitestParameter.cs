/*
 * Name, type name and value of one parameter, all as strings, plus the unique id of the object
 * that owns it.
 */
using System;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class LegitestParameter : ILegitestParameter
    {
        public string Name { get; set; }

        public string Type { get; set; }

        public string Value { get; set; }

        public Guid OwningUniqueId { get; set; }
    }
}
