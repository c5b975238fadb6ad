/*
 * Abstracts getting the current TaskScheduler, so callers can schedule task continuations on it
 * without capturing it directly.
 */
using System.Threading.Tasks;

namespace GarbeNix.UI.Sql.Interfaces
{
    public interface IContextService
    {
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Shouldn't be a property")]
        TaskScheduler GetCurrentContext();
    }
}
