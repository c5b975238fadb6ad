/*
 * Extends RuleDate with a name, standard offset, rule type text, minimum and maximum year and a
 * year type, all settable only inside the assembly.
 */
namespace GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion.ZoneInfo
{
    using System;

    internal class Rule :RuleDate
    {
        /// <summary>
        /// Internal constructor, so only this assembly creates instances.
        /// </summary>
        internal Rule()
        {
        }

        public string Name { get; internal set;}

        public TimeSpan StandardOffset { get; internal set;} 

        public string TypeOfRule { get; internal set;}

        public int MinYear { get; internal set;}

        public int MaxYear { get; internal set;}

        public TypeOfYear YearType { get; internal set; }
    }
}
