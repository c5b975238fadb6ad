/*
 * Responses to a parse error: raise an event, advance to the next line, or throw.
 */
namespace GarbeNix.TaskFactory.DelimitedFileReader
{
    public enum ParseErrorAction
    {
        RaiseEvent,
        AdvanceToNextLine,
        ThrowException
    }
}
