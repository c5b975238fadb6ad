/*
 * A plain data pair that maps a variable name to a token path.
 */
namespace GarbeNix.TaskFactory.Components.Sources.Rest
{
    public class ExecutionStepVariableMapping
    {
        public string VariableName { get; set; }
        public string TokenPath { get; set; }
    }
}
