/*
 * Defines two string constants: the key for a Marketo connection type and an assembly-qualified UI
 * type name.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.Marketo
{
    public class Constants
    {
        public const string ConnectionType = "MarketoConnectionManagerTF";
        public const string PropertyFileUiDescription = "GarbeNix.TaskFactory.ConnectionManagers.UI.Marketo.MarketoConnectionUI, GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
