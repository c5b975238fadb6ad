using System;
using System.IO;
using System.Reflection;

namespace GarbeNix.LegiTest.VsExtension
{
    /// <summary>
    /// Lets the package's dependent assemblies load from the folder that holds the package, which
    /// is not on Visual Studio's probing path. Called once from the package's static constructor.
    /// </summary>
    internal static class DependencyManager
    {
        private static readonly object Lock = new object();

        private static bool _initialized;

        public static void Initialize()
        {
            lock (Lock)
            {
                if (_initialized)
                {
                    return;
                }
                _initialized = true;
                AppDomain.CurrentDomain.AssemblyResolve += OnAssemblyResolve;
            }
        }

        private static Assembly OnAssemblyResolve(object sender, ResolveEventArgs args)
        {
            var folder = Path.GetDirectoryName(typeof(DependencyManager).Assembly.Location);
            if (string.IsNullOrEmpty(folder))
            {
                return null;
            }
            // Resource satellites and assemblies not deployed beside the package are left to the
            // runtime.
            var path = Path.Combine(folder, new AssemblyName(args.Name).Name + ".dll");
            return File.Exists(path) ? Assembly.LoadFrom(path) : null;
        }
    }
}
