using GarbeNix.Common.SoftSecure.Client;

namespace GarbeNix.UI.SoftSecure
{
    /// <summary>
    /// The environment identifier the user last activated under, offered again by the next
    /// activation; null when none is saved.
    /// </summary>
    internal static class PersistedEnvironmentName
    {
        private static readonly PersistentHiddenStore Store = new PersistentHiddenStore("EnvironmentName");

        public static string Name
        {
            get { return Store.Get("Name"); }
            set { Store.Set("Name", value); }
        }
    }
}
