/*
 * Holds two string constants: a connection type key and an assembly-qualified type name of a
 * connection UI class, both fixed at compile time.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.Marketo
{
    public class Constants
    {
        public const string ConnectionType = "MarketoConnectionManagerTF";

        public const string PropertyFileUiDescription =
            "GarbeNix.TaskFactory.ConnectionManagers.UI.Marketo.MarketoConnectionUI, " +
            "GarbeNix.TaskFactory.ConnectionManagers110.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
