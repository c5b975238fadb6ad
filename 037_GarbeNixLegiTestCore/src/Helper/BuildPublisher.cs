/*
 * Packages a main assembly, its referenced assemblies and any parameter sets into compressed
 * AssemblyItemModel records and pushes them to a server through an API client. The main assembly's
 * GUID and version are read in a temporary AppDomain, so the file is loaded only there and is
 * released when that domain is unloaded. Referenced paths are filtered against a fixed set of
 * framework file names. Every record is tagged with the main assembly's GUID and one shared UTC
 * publish time. The string overload only builds a Uri and delegates.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.HostIntegration;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.HostIntegration;
using GarbeNix.LegiTest.HostIntegration.Models;

namespace GarbeNix.LegiTest.Core.Helper
{
    public static class BuildPublisher
    {
        public static AssemblyInfo GetAssemblyInfo(string assemblyPath)
        {
            if (string.IsNullOrWhiteSpace(assemblyPath)) { throw new ArgumentNullException("assemblyPath"); }

            AppDomain domain = null;
            try
            {
                domain = AppDomain.CreateDomain("TempDomain");
                // The instance lives in TempDomain and a proxy is returned here, so GetInfoFrom
                // runs and loads the assembly there; only the serialized AssemblyInfo comes back.
                var helper = (AssemblyHelper)domain.CreateInstanceAndUnwrap(typeof(AssemblyHelper).Assembly.FullName, typeof(AssemblyHelper).FullName);
                return helper.GetInfoFrom(assemblyPath);
            }
            finally
            {
                // Runs even when loading throws, so the temporary domain is always unloaded; the
                // null check covers a failed CreateDomain.
                if (domain != null) { AppDomain.Unload(domain); }
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is correct.")]
        public static bool PublishOutput(Uri targetUrl, string mainAssemblyPath, IEnumerable<string> referencedAssemblyPaths, ICollection<PublishableParameterSet> parameterSets, bool runTestsAfterPublish)
        {
            if (targetUrl == null) { throw new ArgumentNullException("targetUrl"); }
            if (string.IsNullOrEmpty(mainAssemblyPath)) { throw new ArgumentNullException("mainAssemblyPath"); }
            if (referencedAssemblyPaths == null) { throw new ArgumentNullException("referencedAssemblyPaths"); }

            // The GUID is read before any file contents or network work, so a bad main assembly
            // fails before anything is sent.
            var mainAssemblyInfo = GetAssemblyInfo(mainAssemblyPath);
            var mainAssemblyItemModel = new AssemblyItemModel
            {
                EntryPointUniqueId = mainAssemblyInfo.Guid,
                AssemblyVersion = mainAssemblyInfo.Version,
                Content = (AssemblyItemModel.CompressArray(File.ReadAllBytes(mainAssemblyPath))),
                IsEntryPoint = true,
                Name = Path.GetFileName(mainAssemblyPath),
            };

            // FilterAssemblyPaths is lazy; the referenced files are read only when ToList below
            // enumerates the query.
            var filteredReferencedAssemblies = FilterAssemblyPaths(referencedAssemblyPaths);

            var assemblyItemModels = filteredReferencedAssemblies.Select(x =>
                new AssemblyItemModel
                {
                    EntryPointUniqueId = mainAssemblyInfo.Guid,
                    Content = AssemblyItemModel.CompressArray(System.IO.File.ReadAllBytes(x)),
                    IsEntryPoint = false,
                    Name = System.IO.Path.GetFileName(x),
                })
                .ToList();

            // Putting the entry point at index 0 makes the order main assembly, then references,
            // then the parameter sets appended below.
            assemblyItemModels.Insert(0, mainAssemblyItemModel);

            // Each parameter set is sent as UTF-8 bytes of its element's text, compressed like the
            // assemblies and stored under the set's own name.
            parameterSets.Each(x => assemblyItemModels.Add(
                new AssemblyItemModel
                {
                    EntryPointUniqueId = mainAssemblyInfo.Guid,
                    Content = AssemblyItemModel.CompressArray(Encoding.UTF8.GetBytes(x.Element.ToString())),
                    IsEntryPoint = false,
                    Name = x.Name,
                }));

            // Captured once so every record carries the identical timestamp rather than slightly
            // different clock readings.
            var publishedDate = DateTime.UtcNow;
            assemblyItemModels.Each(x => x.LastPublishedDate = publishedDate);

            var client = ApiClientFactory.Create(targetUrl.OriginalString, true, null);

            // The connection is checked before pushing; when offline, an InvalidOperationException
            // naming the target URL is raised instead of attempting the upload.
            if (!client.IsOnline)
            {
                throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, Strings.BuildPublisher_PublishOutput_Could_not_connect_to_the_server___0_, targetUrl));
            }

            // Success means the server answered with a non-empty Guid.
            return client.PushAssemblySet(assemblyItemModels, runTestsAfterPublish) != Guid.Empty;
        }

        public static IEnumerable<string> FilterAssemblyPaths(IEnumerable<string> referencedAssemblyPaths)
        {
            if (referencedAssemblyPaths == null) { throw new ArgumentNullException("referencedAssemblyPaths"); }
            var ignoreReferenceNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
            {
                "System.dll",
                "System.Xml.dll",
                "System.Data.dll",
                "System.Data.Linq.dll",
            };
            // Only the file-name part is compared, ignoring case, so a path ending in SYSTEM.DLL
            // is dropped while System.Core.dll is kept. The result is a deferred query over the
            // input.
            return referencedAssemblyPaths.Where(x => !ignoreReferenceNames.Contains(System.IO.Path.GetFileName(x)));
        }

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is correct.")]
        public static bool PublishOutput(string targetUrl, string mainAssemblyPath, IEnumerable<string> referencedAssemblyPaths, ICollection<PublishableParameterSet> parameterSets, bool runTestsAfterPublish)
        {
            // Blank strings are rejected here; a malformed non-blank string makes the Uri
            // constructor throw UriFormatException.
            if (string.IsNullOrWhiteSpace(targetUrl)) { throw new ArgumentNullException("targetUrl"); }
            return BuildPublisher.PublishOutput(new Uri(targetUrl), mainAssemblyPath, referencedAssemblyPaths, parameterSets, runTestsAfterPublish);
        }
    }
}
