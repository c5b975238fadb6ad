/*
 * Reads an assembly file's version and GuidAttribute value through reflection and returns them as
 * an AssemblyInfo. AssemblyHelper derives from MarshalByRefObject so it can be created inside
 * another AppDomain and called through a proxy. AssemblyInfo is serializable, so the result
 * crosses back to the caller as a copy.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

namespace GarbeNix.LegiTest.Core.Helper
{
    public class AssemblyHelper : MarshalByRefObject
    {
        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic", Justification = "Needs to be an instance method as is called across AppDomain boundary.")]
        [SuppressMessage("Microsoft.Reliability", "CA2001:AvoidCallingProblematicMethods", MessageId = "System.Reflection.Assembly.LoadFile", Justification = "Assembly needs to be loaded in order to get the Guid")]
        public AssemblyInfo GetInfoFrom(string assemblyPath)
        {
            // Whitespace-only paths are rejected as well as null ones, before any load is
            // attempted.
            if (string.IsNullOrWhiteSpace(assemblyPath)) { throw new ArgumentNullException("assemblyPath"); }

            var assembly = Assembly.LoadFile(assemblyPath);
            var version = assembly.GetName().Version.ToString();
            var guids = assembly.GetCustomAttributes(typeof(GuidAttribute), true).OfType<GuidAttribute>().ToList();

            // Only the first GuidAttribute found is used, and with none Guid.Empty is returned. A
            // value not in GUID format makes the Guid constructor throw FormatException.
            return new AssemblyInfo(guids.Count > 0 ? new Guid(guids[0].Value) : Guid.Empty, version);
        }
    }

    [Serializable]
    public class AssemblyInfo
    {
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "guid", Justification = "Is acceptably specific for info about an assembly.")]
        public AssemblyInfo(Guid guid, string version)
        {
            this.Guid = guid;
            this.Version = version;
        }
        public string Version { get; private set; }
        public Guid Guid { get; private set; }
    }
}
