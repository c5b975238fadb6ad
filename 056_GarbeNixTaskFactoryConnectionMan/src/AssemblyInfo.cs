using System.Reflection;
using System.Runtime.CompilerServices;
using System.Resources;
using System.Runtime.InteropServices;
using AssemblyMetadata;

[assembly: AssemblyInfo("GarbeNix Inc.")]

// Information about this assembly is defined by the following attributes. 
// Change them to the values specific to your project.

[assembly: AssemblyTitle("GarbeNix TaskFactory Dynamics Connection Manager")]
[assembly: AssemblyDescription("This tool allows user to interact with Rest endpoints")]
[assembly: AssemblyConfiguration("")]
[assembly: AssemblyCompany("GarbeNix")]
[assembly: AssemblyProduct("GarbeNix TaskFactory")]
[assembly: AssemblyCopyright("GarbeNix 2010")]
[assembly: AssemblyTrademark("")]
[assembly: AssemblyCulture("")]


[assembly: ComVisible(false)]
