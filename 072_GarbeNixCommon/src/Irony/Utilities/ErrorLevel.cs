/*
 * Three severities whose implicit values 0, 1 and 2 rise from Info to Error.
 */
namespace GarbeNix.Common.Irony.Utilities
{
    public enum ErrorLevel
    {
        Info,
        Warning,
        Error,
    }
}
