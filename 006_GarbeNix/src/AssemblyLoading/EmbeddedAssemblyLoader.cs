namespace AssemblyLoading
{
    using System;
    using System.IO;
    using System.Reflection;

    /// <summary>
    /// The model assembly loader ensures that the model assembly
    /// is loaded in to the execution space.
    /// </summary>
    internal class EmbeddedAssemblyLoader
    {
        #region Fields

        /// <summary>
        /// Maintains a reference to the Runtime Assembly if there
        /// is one.
        /// </summary>
        private static readonly Assembly runtime;

        #endregion
        #region Constructors

        /// <summary>
        /// Initializes static members of the EmbeddedAssemblyLoader class.
        /// </summary>
        static EmbeddedAssemblyLoader()
        {
            // The handlers are registered before the Assembly.Load below, so that load can be
            // satisfied by ResolveHandler from the embedded resource.
            AppDomain.CurrentDomain.ResourceResolve += new ResolveEventHandler(EmbeddedAssemblyLoader.ResourceResolveHandler);
            AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(EmbeddedAssemblyLoader.ResolveHandler);

            Assembly runtimeAssembly = Assembly.GetExecutingAssembly();
            // The name is this assembly's simple name plus '&'. The same string is used as the
            // manifest resource name.
            string name = EmbeddedAssemblyLoader.GetToken(runtimeAssembly);
            EmbeddedAssemblyLoader.runtime = Assembly.Load(name);
        }

        #endregion
        #region Internals

        /// <summary>
        /// Ensures that the static members of the loader are initialized.
        /// </summary>
        internal static void Initialize()
        {
        }

        #endregion
        #region Privates

        /// <summary>
        /// Resolves the model assembly at runtime.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="args">
        /// The args.
        /// </param>
        /// <returns>
        /// The assembly.
        /// </returns>
        private static Assembly ResolveHandler(object sender, ResolveEventArgs args)
        {
            // Only requests whose name starts with the simple name plus '&' are served here.
            // Everything else falls through with null.
            Assembly runtimeAssembly = Assembly.GetExecutingAssembly();
            string name = EmbeddedAssemblyLoader.GetToken(runtimeAssembly);
            if (args.Name.StartsWith(name))
            {
                Stream moduleStream = runtimeAssembly.GetManifestResourceStream(name);

                // The resource is decoded according to its header flags before loading.
                byte[] moduleBytes = ResourceDecryptor.ReadResource(97, moduleStream);

                // The assembly is loaded from bytes, so it has no file location on disk.
                return Assembly.Load(moduleBytes);
            }

            // Returning null lets other handlers try, or the load fails as usual.
            return null;
        }

        /// <summary>
        /// An internal friend method that is called by the resource manager.
        /// </summary>
        /// <param name="sender">The sender object.</param>
        /// <param name="args">The ResolveEventArgs.</param>
        /// <returns>The assembly.</returns>
        private static Assembly ResourceResolveHandler(object sender, ResolveEventArgs args)
        {
            // Any resource name carried by the loaded assembly is redirected to that assembly.
            if (EmbeddedAssemblyLoader.runtime != null)
            {
                string[] names = EmbeddedAssemblyLoader.runtime.GetManifestResourceNames();
                foreach (string name in names)
                {
                    if (name == args.Name)
                    {
                        return EmbeddedAssemblyLoader.runtime;
                    }
                }

                // We didn't find the assembly...
                return null;
            }

            // Reached only when runtime is null, so null is returned.
            return EmbeddedAssemblyLoader.runtime;
        }

        #endregion

        /// <summary>
        /// Gets the token.
        /// </summary>
        /// <param name="assembly">
        /// The assembly.
        /// </param>
        /// <returns>
        /// The token.
        /// </returns>
        private static string GetToken(Assembly assembly)
        {
            string assemblyName = assembly.FullName;
            int pos = assemblyName.IndexOf(',');
            if (pos >= 0)
            {
                assemblyName = assemblyName.Substring(0, pos);
            }

            return assemblyName + '&';
        }
    }
}
