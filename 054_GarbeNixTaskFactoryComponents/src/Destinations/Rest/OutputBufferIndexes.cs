/*
 * Holds the buffer column positions of the four response and error output columns, each -1 until a
 * lookup sets it.
 */
namespace GarbeNix.TaskFactory.Components.Destinations.Rest
{
    public class OutputBufferIndexes
    {
        public int ExecutionResultsIndex { get; set; } = -1;
        public int HttpErrorCodeIndex { get; set; } = -1;
        public int HttpErrorCodeDescriptionIndex { get; set; } = -1;
        public int ErrorResponseIndex { get; set; } = -1;
    }
}
