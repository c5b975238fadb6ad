/*
 * Two explicitly numbered modes, Copy and Move.
 */
namespace GarbeNix.LegiTest.Core.Actions
{
    public enum CopyMoveMode
    {
        Copy = 0,
        Move = 1,
    }
}
