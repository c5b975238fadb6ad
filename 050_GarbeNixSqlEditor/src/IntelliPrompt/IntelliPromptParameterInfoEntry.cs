/*
 * Holds the name and type text of one parameter; both are set once in the constructor and neither
 * is checked for null.
 */
namespace GarbeNix.SqlEditor.IntelliPrompt
{
    public class IntelliPromptParameterInfoEntry
    {
        public IntelliPromptParameterInfoEntry(string parameterName, string parameterType)
        {
            this.ParameterName = parameterName;
            this.ParameterType = parameterType;
        }

        public string ParameterName { get; private set; }

        public string ParameterType { get; private set; }
    }
}
