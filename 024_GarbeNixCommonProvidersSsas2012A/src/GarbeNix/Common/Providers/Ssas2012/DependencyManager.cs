namespace GarbeNix.Common.Providers.Ssas2012
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Reflection;

    #endregion

    /// <summary>
    /// Utility for assembly dependency injection.
    /// </summary>
    internal static class DependencyManager
    {
        #region Local Constants
        /// <summary>
        /// Fallback assemblies tried in this order, newest first, so the highest installed version
        /// wins.
        /// </summary>
        private static readonly IList<string> TargetAssemblies = new[]
        {
            "Microsoft.AnalysisServices, Version=11.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91",
            "Microsoft.AnalysisServices, Version=10.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91",
            "Microsoft.AnalysisServices, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91",
        };
        /// <summary>
        /// Only a request whose full name matches this exactly, ignoring case, is redirected; any
        /// other version or culture is left to normal resolution.
        /// </summary>
        private const string SourceAssembly = "Microsoft.AnalysisServices, Version=12.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91";
        #endregion

        #region Instance Methods
        /// <summary>
        /// Subscribes a new handler on each call, so calling it more than once makes every failed
        /// load try the fallbacks again.
        /// </summary>
        public static void Initialize()
        {
            // Requests for the 12.0 assembly are redirected to whichever earlier version (11, 10 or 9) can be loaded.
            // See http://msdn.microsoft.com/en-us/library/system.appdomain.assemblyresolve.aspx
            AppDomain.CurrentDomain.AssemblyResolve += ResolveEventHandler;
        }

        /// <summary>
        /// Runs only after normal binding has failed; returning null leaves the load failing as it
        /// would have without this handler.
        /// </summary>
        private static Assembly ResolveEventHandler(object sender, ResolveEventArgs args)
        {
            // Check to see if Microsoft.AnalysisServices 12.0 is being requested
            if (args.Name.Equals(SourceAssembly, StringComparison.OrdinalIgnoreCase))
            {
                // Since 12.0 was requested, try to satisfy it with any of the targeted assemblies
                foreach (string assemblyFullName in TargetAssemblies)
                {
                    Assembly assembly;
                    // Each load failure below is treated as "not installed here" so the next,
                    // older version is tried.
                    try
                    {
                        // Try to load the targeted version
                        assembly = Assembly.Load(assemblyFullName);
                    }
                    catch (FileNotFoundException) // throws when the assembly wasn't found
                    {
                        assembly = null;
                    }
                    catch (FileLoadException) // assembly was found, but threw an exception during loading
                    {
                        assembly = null;
                    }
                    catch (BadImageFormatException) // assembly was found, but something in the image was bad (e.g. an attempt to load an x64 assembly into an x86 application) 
                    {
                        assembly = null;
                    }

                    // If a targeted version was loaded, we'll return it as the assembly, just as AssemblyResolve suggests 
                    if (assembly != null)
                        return assembly;
                }
            }

            // Otherwise we simply return null to let the 
            // native assembly resolve function handle things
            return null;
        }
        #endregion
    }
}
