/*
 * Supplies a fixed list of TypeDescriptor entries, each pairing a short name with the fully
 * qualified name of a type in Microsoft.SqlServer.Dts.Runtime.
 */
using System.Collections.Generic;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssis2017
{
    public static class SsisTypeListProvider
    {
        public static IList<TypeDescriptor> GetTypes()
        {
            // A new list is built on every call, so a caller can change the returned list without
            // affecting later calls. Each of the nine entries uses the simple type name as its
            // short name, for example "Variable" for "Microsoft.SqlServer.Dts.Runtime.Variable".
            return new List<TypeDescriptor>
            {
                new TypeDescriptor("Variable", "Microsoft.SqlServer.Dts.Runtime.Variable"),
                new TypeDescriptor("ProjectParameter", "Microsoft.SqlServer.Dts.Runtime.ProjectParameter"),
                new TypeDescriptor("LogEntryInfo", "Microsoft.SqlServer.Dts.Runtime.LogEntryInfo"),
                new TypeDescriptor("DtsEventHandler", "Microsoft.SqlServer.Dts.Runtime.DtsEventHandler"),
                new TypeDescriptor("EventInfo", "Microsoft.SqlServer.Dts.Runtime.EventInfo"),
                new TypeDescriptor("ConnectionManager", "Microsoft.SqlServer.Dts.Runtime.ConnectionManager"),
                new TypeDescriptor("LogProvider", "Microsoft.SqlServer.Dts.Runtime.LogProvider"),
                new TypeDescriptor("Configuration", "Microsoft.SqlServer.Dts.Runtime.Configuration"),
                new TypeDescriptor("ExtendedProperty", "Microsoft.SqlServer.Dts.Runtime.ExtendedProperty")
            };
        }
    }
}
