/*
 * Applies the generic multi-select data-control behavior to ReportMetadata items; it adds no
 * members.
 */
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Providers.Ssrs.Models;
using GarbeNix.UI.Sql.Behaviors;

namespace GarbeNix.Common.Providers.Ssrs.Behaviors
{
    /// <summary>
    /// Stops the spelling check from flagging "Multi" in the class name.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi")]
    public class MultiSelectRadTreeListViewBehavior : MultiSelectDataControlBehaviorBase<ReportMetadata>
    {
    }
}
