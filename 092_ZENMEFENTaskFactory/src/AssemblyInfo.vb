Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Security
Imports System.Security.Permissions

<Assembly: AssemblyTitle("ZENMEFEN.TaskFactory100.UI")> 
<Assembly: AssemblyDescription("")> 
<Assembly: AssemblyCompany("Northwind Labs")> 
<Assembly: AssemblyProduct("ZENMEFEN.TaskFactory100.UI")> 
<Assembly: AssemblyCopyright("Copyright © 2011 - Northwind Labs")> 
<Assembly: AssemblyTrademark("")> 
<Assembly: AssemblyFileVersion("1.0.0.0")> 
<Assembly: AssemblyVersion("1.0.0.0")> 
