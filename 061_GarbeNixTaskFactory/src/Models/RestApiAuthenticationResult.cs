/*
 * Pair of strings, Name and Value, holding one item of an authentication result.
 */
namespace GarbeNix.TaskFactory.Models
{
    public class RestApiAuthenticationResult
    {
        public string Name { get; set; }

        public string Value { get; set; }
    }
}
