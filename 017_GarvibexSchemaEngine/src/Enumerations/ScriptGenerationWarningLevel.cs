/*
 * Warning levels rising from Low, 0, to Critical, 3.
 */
namespace Garvibex.SchemaEngine.Enumerations
{
    public enum ScriptGenerationWarningLevel
    {
        Low,
        Medium,
        High,
        Critical
    }
}
