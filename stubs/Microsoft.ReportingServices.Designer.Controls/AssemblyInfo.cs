// Stands in for the version of the report designer assembly (Microsoft.ReportingServices.Designer.Controls,
// version 12) whose type names 031's RdlomTypeListProvider lists.
using System.Reflection;

[assembly: AssemblyVersion("12.0.0.0")]
[assembly: AssemblyFileVersion("12.0.0.0")]
