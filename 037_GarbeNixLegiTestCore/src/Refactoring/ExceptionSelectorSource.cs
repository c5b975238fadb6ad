/*
 * Where an exception selection was made from.
 */
namespace GarbeNix.LegiTest.Core.Refactoring
{
    public enum ExceptionSelectorSource
    {
        ExceptionTree = 0,
        RecentSelection = 1,
        Search = 2,
    }
}
