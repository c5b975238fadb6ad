/*
 * Extends RuleDate with a Year that only code in the same assembly can set or construct.
 */
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion.ZoneInfo
{
    [SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")]
    class TfTimeZoneRuleUntil : RuleDate
    {
        internal TfTimeZoneRuleUntil()
        {
        }

        public int Year { get; internal set; }
    }
}
