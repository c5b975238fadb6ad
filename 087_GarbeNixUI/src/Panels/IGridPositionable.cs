/*
 * Anything with a readable and settable Point position on a grid.
 */
using System.Diagnostics.CodeAnalysis;
using System.Drawing;

namespace GarbeNix.UI.Panels
{
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Positionable", Justification = "It's a word?")]
    public interface IGridPositionable
    {
        Point GridPosition { get; set; }
    }
}
