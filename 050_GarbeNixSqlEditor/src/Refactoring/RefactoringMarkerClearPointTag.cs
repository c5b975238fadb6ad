/*
 * Declares an empty internal class with no members.
 */
namespace GarbeNix.SqlEditor.Refactoring
{
    internal class RefactoringMarkerClearPointTag
    {
    }
}
