/*
 * Choices for a missing field: raise a parse error, use an empty value, or use null.
 */
namespace GarbeNix.TaskFactory.DelimitedFileReader
{
    public enum MissingFieldAction
    {
        ParseError,
        ReplaceByEmpty,
        ReplaceByNull,
    }
}
