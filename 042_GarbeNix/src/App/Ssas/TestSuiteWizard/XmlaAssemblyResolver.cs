/*
 * Registers a fallback for the XMLA client library. When the runtime cannot bind the version 14
 * assembly, a resolve handler tries each older installed version in turn, newest first, and
 * returns the first one that loads. Initialize takes a lock and checks a flag, so the handler is
 * attached only once. It also initializes CarbonProviderSetManager before hooking the event.
 * Requests for names that are not listed, or with no loadable candidate, return null.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

using GarbeNix.CarbonFramework;

namespace App.Ssas.TestSuiteWizard
{
    /// <summary>
    ///     Falls back to older installed versions of the XMLA client library when the referenced version is missing.
    /// </summary>
    internal static class XmlaAssemblyResolver
    {
        /// <summary>
        /// Read and written only under SyncRoot, so concurrent or repeated Initialize calls attach
        /// OnAssemblyResolve once.
        /// </summary>
        private static bool _isInitialized;

        /// <summary>
        /// Maps a full requested display name to fallback names tried in the listed order. The key
        /// lookup ignores case.
        /// </summary>
        private static readonly Dictionary<string, IList<string>> ResolvableAssemblies =
            new Dictionary<string, IList<string>>(StringComparer.OrdinalIgnoreCase)
            {
                {
                    "Microsoft.AnalysisServices.Xmla, Version=14.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91",
                    new[]
                    {
                        "Microsoft.AnalysisServices.Xmla, Version=13.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91",
                        "Microsoft.AnalysisServices.Xmla, Version=12.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91",
                        "Microsoft.AnalysisServices.Xmla, Version=11.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91",
                        "Microsoft.AnalysisServices.Xmla, Version=10.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91",
                        "Microsoft.AnalysisServices.Xmla, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91"
                    }
                }
            };

        private static readonly object SyncRoot = new object();

        public static void Initialize()
        {
            lock (SyncRoot)
            {
                if (_isInitialized)
                    return;

                _isInitialized = true;
                CarbonProviderSetManager.Initialize();
                // AssemblyResolve fires only after normal binding fails, so a present version 14
                // assembly never reaches this handler.
                AppDomain.CurrentDomain.AssemblyResolve += OnAssemblyResolve;
            }
        }

        private static Assembly OnAssemblyResolve(object sender, ResolveEventArgs args)
        {
            IList<string> candidates;
            // args.Name must equal the key's full display name, ignoring case, so a request for
            // any other version or token is not handled here.
            if (ResolvableAssemblies.TryGetValue(args.Name, out candidates))
            {
                foreach (var candidate in candidates)
                {
                    Assembly assembly;
                    // Missing, unloadable or wrong-format candidates count as absent and the next
                    // one is tried; any other exception escapes the handler.
                    try
                    {
                        assembly = Assembly.Load(candidate);
                    }
                    catch (FileNotFoundException)
                    {
                        assembly = null;
                    }
                    catch (FileLoadException)
                    {
                        assembly = null;
                    }
                    catch (BadImageFormatException)
                    {
                        assembly = null;
                    }

                    if (assembly != null)
                        return assembly;
                }
            }

            // Null tells the runtime this handler could not supply the assembly, so the original
            // load failure stands.
            return null;
        }
    }
}
