/*
 * Static accessors for a stored user name, password and activation flag. Each value is kept as a
 * string under a fixed key in one PersistentHiddenStore named "PwAccountDetails".
 */
using GarbeNix.Common.SoftSecure.Client;

namespace GarbeNix.UI.SoftSecure
{
    internal static class PwAccountStore
    {
        private static readonly PersistentHiddenStore Store = new PersistentHiddenStore("PwAccountDetails");

        public static string UserName
        {
            get { return Store.Get("UserName"); }
            set { Store.Set("UserName", value); }
        }

        public static string Password
        {
            get { return Store.Get("Password"); }
            set { Store.Set("Password", value); }
        }

        public static bool UserBasedActivationEnabled
        {
            // The flag is stored as bool.ToString() text, so a read is true only when the stored
            // string equals true.ToString(); any other stored value reads as false.
            get { return Store.Get("UserBasedActivationEnabled") == true.ToString(); }
            set { Store.Set("UserBasedActivationEnabled", value.ToString()); }
        }
    }
}
