/*
 * Hooks the current AppDomain's assembly resolution so that failed loads of a fixed set of
 * Reporting Services assemblies are handed to VisualStudioDllHelper.GetAssembly, along with a DLL
 * file name and a shared list of versions. The static constructor attaches the handler the first
 * time the class is used. Initialize then fills the version list from 14.0 down to 8.0. The
 * handler reads that list on every request, so resolution should not be needed before Initialize
 * has run. In this code, SsrsReaderExt's static constructor calls Initialize.
 */
namespace GarbeNix.Common.Providers.SsrsProviderShell
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Reflection;
    using CarbonFramework.Providers;

    /// <summary>
    /// Assembly dependency manager.
    /// </summary>
    internal sealed class DependencyManager
    {
        /// <summary>
        /// The list of SQL versions to attempt.
        /// </summary>
        private static readonly List<Version> Versions = new List<Version>();

        /// <summary>
        /// List of assemblies we are handling.
        /// </summary>
        private static readonly Dictionary<string, string> Assemblies =
            new Dictionary<string, string>
            {
                { "Microsoft.ReportingServices.Designer.Controls", "Microsoft.ReportingServices.Designer.Controls.dll" },
                { "Microsoft.ReportingServices.QueryDesigners", "Microsoft.ReportingServices.QueryDesigners.dll" },
                { "Microsoft.ReportingServices.RichText", "Microsoft.ReportingServices.RichText.dll" },
                { "Microsoft.ReportingServices.RPLObjectModel", "Microsoft.ReportingServices.RPLObjectModel.dll" },
                { "Microsoft.ReportingServices.ReportDesign.Common", "Microsoft.ReportingServices.ReportDesign.Common.dll" }
            };

        /// <summary>
        /// Initializes static members of the <see cref="DependencyManager"/> class.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline", Justification = "Necessary for event handler")]
        static DependencyManager()
        {
            // Static constructors run once per AppDomain, so the handler is attached only once,
            // however often Initialize is called.
            AppDomain.CurrentDomain.AssemblyResolve += ResolveEventHandler;
        }

        /// <summary>
        /// Initializes the <see cref="DependencyManager"/> class.
        /// </summary>
        public static void Initialize()
        {
            // Clearing first keeps repeated Initialize calls from piling up duplicate entries.
            Versions.Clear();
            // Entries go from newest to oldest, and GetAssembly receives them in this order.
            Versions.AddRange(new Version[]
            {
                new Version(14, 0),
                new Version(13, 0),
                new Version(12, 0),
                new Version(11, 0),
                new Version(10, 0),
                new Version(9, 0),
                new Version(8, 0)
            });
        }

        /// <summary>
        /// Returns null for any assembly outside the table, which leaves that load to other
        /// handlers or to fail as usual.
        /// </summary>
        private static Assembly ResolveEventHandler(object sender, ResolveEventArgs args)
        {
            // Matches by case-insensitive prefix of the full display name. For example,
            // "Microsoft.ReportingServices.RichText, Version=..., Culture=neutral" matches the
            // RichText key and yields "Microsoft.ReportingServices.RichText.dll". When nothing
            // matches, the default pair's Value is null.
            var name = Assemblies.FirstOrDefault(item => args.Name.StartsWith(item.Key, StringComparison.OrdinalIgnoreCase)).Value;
            if (name == null)
            {
                return null;
            }

            return VisualStudioDllHelper.GetAssembly(name, Versions);
        }
    }
}
