/*
 * Loads an assembly stored as a manifest resource of the running assembly, and answers the
 * runtime's assembly and resource lookups from it. Both resolve events are hooked before
 * Assembly.Load is called on a name ending in '&'. If the runtime cannot find that name itself,
 * ResolveEmbeddedAssembly supplies it from the resource bytes.
 */
using System;
using System.Reflection;

namespace App.TestGeneration
{
    internal class EmbeddedAssemblyLoader
    {
        private static readonly Assembly innerAssembly;

        static EmbeddedAssemblyLoader()
        {
            AppDomain.CurrentDomain.ResourceResolve += FindEmbeddedAssembly;
            AppDomain.CurrentDomain.AssemblyResolve += ResolveEmbeddedAssembly;

            Assembly executingAssembly = Assembly.GetExecutingAssembly();
            string resourceName = GetPathPrefix(executingAssembly);
            innerAssembly = Assembly.Load(resourceName);
        }

        /// <summary>
        /// Empty: calling it only forces the static constructor to run, which happens at most once.
        /// </summary>
        internal static void Initialize()
        {
        }

        private static Assembly ResolveEmbeddedAssembly(object sender, ResolveEventArgs args)
        {
            Assembly executingAssembly = Assembly.GetExecutingAssembly();
            string resourceName = GetPathPrefix(executingAssembly);
            if (args.Name.StartsWith(resourceName))
            {
                // The resource carries the same prefix name, and the bytes returned for it are
                // loaded straight from memory.
                var stream = executingAssembly.GetManifestResourceStream(resourceName);
                byte[] buffer = SecureBlobReader.DecodeSafe(97L, stream);

                return Assembly.Load(buffer);
            }
            return null;
        }

        private static String GetPathPrefix(Assembly executingAssembly)
        {
            string name = executingAssembly.FullName;
            int comma = name.IndexOf(',');
            if (comma >= 0)
                name = name.Substring(0, comma);
            // For example, 'Tool, Culture=neutral' becomes 'Tool&'.
            return name + '&';
        }

        private static Assembly FindEmbeddedAssembly(object sender, ResolveEventArgs args)
        {
            // Until the static constructor has stored the inner assembly, every resource request
            // gets null.
            if (innerAssembly != null)
            {
                foreach (string resourceName in innerAssembly.GetManifestResourceNames())
                    if (resourceName == args.Name)
                        return innerAssembly;
                return null;
            }
            return innerAssembly;
        }
    }
}
