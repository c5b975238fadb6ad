using System;
using Microsoft.Win32;

namespace GarbeNix.Common.SoftSecure.Client
{
    /// <summary>
    /// Named string values kept in the registry under Software\GarbeNix\Store\{name}, for the
    /// current user or, when machineWide is set, for the machine.
    /// </summary>
    public class PersistentHiddenStore
    {
        private const string RootPath = @"Software\GarbeNix\Store\";
        private readonly string keyPath;
        private readonly bool machineWide;

        public PersistentHiddenStore(string name)
            : this(name, false)
        {
        }

        public PersistentHiddenStore(string name, bool machineWide)
        {
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException("name");
            }

            keyPath = RootPath + name;
            this.machineWide = machineWide;
        }

        private RegistryKey Hive
        {
            get { return machineWide ? Registry.LocalMachine : Registry.CurrentUser; }
        }

        /// <summary>Returns the stored value, or null when none is stored.</summary>
        public string Get(string valueName)
        {
            using (var key = Hive.OpenSubKey(keyPath))
            {
                return key == null ? null : key.GetValue(valueName) as string;
            }
        }

        public void Set(string valueName, string value)
        {
            using (var key = Hive.CreateSubKey(keyPath))
            {
                if (value == null)
                {
                    key.DeleteValue(valueName, false);
                }
                else
                {
                    key.SetValue(valueName, value);
                }
            }
        }
    }
}
