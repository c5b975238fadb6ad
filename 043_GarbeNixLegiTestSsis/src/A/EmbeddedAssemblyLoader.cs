/*
 * Loads a companion assembly whose bytes sit, encoded, in a manifest resource of the executing
 * assembly. The static constructor hooks assembly and resource resolution, then loads the
 * companion by name, which OnAssemblyResolve satisfies by decoding that resource. Later resource
 * lookups are answered by the companion when it lists the requested name. EnsureLoaded is empty,
 * so calling it only forces the static constructor to run.
 */
using System;
using System.Reflection;
namespace A {
    class EmbeddedAssemblyLoader {
        static readonly Assembly resourceAssembly;
        static EmbeddedAssemblyLoader()
        {
            AppDomain.CurrentDomain.ResourceResolve += new ResolveEventHandler(OnResourceResolve);
            // Attached before the load below, which relies on this handler to supply the assembly.
            AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(OnAssemblyResolve);
            var executingAssembly = Assembly.GetExecutingAssembly();
            var resourceName = GetResourceAssemblyName(executingAssembly);
            resourceAssembly = Assembly.Load(resourceName);
        }
        public EmbeddedAssemblyLoader()
        {
        }

        static internal void EnsureLoaded()
        {
        }
        private static Assembly OnAssemblyResolve(object sender, ResolveEventArgs args)
        {
            var executingAssembly = Assembly.GetExecutingAssembly();
            var resourceName = GetResourceAssemblyName(executingAssembly);
            if (args.Name.StartsWith(resourceName))
            {
                var stream = executingAssembly.GetManifestResourceStream(resourceName);
                var rawAssembly = EmbeddedResourceDecoder.Decode(97, stream);
                return Assembly.Load(rawAssembly);
            }
            return null;
        }
        private static String GetResourceAssemblyName(Assembly assembly)
        {
            var name = assembly.FullName;
            var commaIndex = name.IndexOf(',');
            if (commaIndex >= 0)
                name = name.Substring(0, commaIndex);
            return name + '&';
        }
        private static Assembly OnResourceResolve(object sender, ResolveEventArgs args)
        {
            if (resourceAssembly != null)
            {
                foreach (var manifestResourceName in resourceAssembly.GetManifestResourceNames())
                    if (manifestResourceName == args.Name)
                        return resourceAssembly;
                return null;
            }
            else
                return resourceAssembly;
        }
    }
}
