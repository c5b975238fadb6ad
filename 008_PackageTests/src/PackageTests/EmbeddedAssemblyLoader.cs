namespace PackageTests
{
    using System;
    using System.IO;
    using System.Reflection;

    /// <summary>
    /// Resolves assemblies and resources embedded in this assembly; handlers are registered once,
    /// in the static constructor.
    /// </summary>
    internal class EmbeddedAssemblyLoader
    {
        #region Static Fields

        private static readonly Assembly ContainedAssembly;

        #endregion

        #region Constructors and Destructors

        static EmbeddedAssemblyLoader()
        {
            // Handlers are attached before Assembly.Load below, so that load can already be
            // resolved through them.
            AppDomain.CurrentDomain.ResourceResolve += OnCurrentDomainResourceResolve;
            AppDomain.CurrentDomain.AssemblyResolve += OnCurrentDomainAssemblyResolve;

            var thisAssembly = Assembly.GetExecutingAssembly();
            var resourceName = GetResourceName(thisAssembly);

            ContainedAssembly = Assembly.Load(resourceName);
        }

        public EmbeddedAssemblyLoader()
        {
        }
        #endregion

        #region Methods

        #region Static Methods

        /// <summary>
        /// Intentionally empty: calling it forces the static constructor to run.
        /// </summary>
        internal static void Touch()
        {
            // This function needs to exist in all cases. The first time
            // EmbeddedAssemblyLoader is referenced, the static #ctor gets called.
        }

        private static Assembly OnCurrentDomainAssemblyResolve(object sender, ResolveEventArgs args)
        {
            var thisAssembly = Assembly.GetExecutingAssembly();
            var resourceName = GetResourceName(thisAssembly);

            // Only names starting with this assembly's short name plus '&' are served; any other
            // request gets null, leaving other resolvers to act.
            if (args.Name.StartsWith(resourceName))
            {
                // First, read our own embedded binary assembly
                Stream stream = thisAssembly.GetManifestResourceStream(resourceName);
                // The byte array is loaded directly, so no file on disk is needed.
                var binaryAssembly = StreamCopier.CopyStreamToBytes(97L, stream);

                // Use the .Net API to load an assembly from a managed byte array
                //  we'll return an instance of that.
                return Assembly.Load(binaryAssembly);
            }

            return null;
        }

        private static string GetResourceName(Assembly assembly)
        {
            var assemblyShortName = assembly.FullName;

            // Need the short (name-only) name for the .dll we will load as a resource
            // i.e., "MyLibrary, Version 3.0.0.0..." will become "MyLibrary"
            var comma = assemblyShortName.IndexOf(',');

            if (comma >= 0)
            {
                assemblyShortName = assemblyShortName.Substring(0, comma);
            }

            return assemblyShortName + '&';
        }


        private static Assembly OnCurrentDomainResourceResolve(object sender, ResolveEventArgs args)
        {
            // Answers only for resource names the contained assembly actually carries; otherwise
            // null.
            if (ContainedAssembly != null)
            {
                foreach (var resource in ContainedAssembly.GetManifestResourceNames())
                {
                    if (resource == args.Name) return ContainedAssembly;
                }

                return null;
            }

            return ContainedAssembly;
        }

        #endregion

    #endregion
    }
}
