Imports System
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

' General Information about an assembly is controlled through the following 
' set of attributes. Change these attribute values to modify the information
' associated with an assembly.

' Review the values of the assembly attributes

<Assembly: AssemblyTitle("ZENMEFEN.TaskFactory.UpsertDestination140")> 
<Assembly: AssemblyDescription("")> 
<Assembly: AssemblyCompany("Example Software")> 
<Assembly: AssemblyProduct("ZENMEFEN.TaskFactory.UpsertDestination140")> 
<Assembly: AssemblyCopyright("Copyright © Example Software 2016")> 
<Assembly: AssemblyTrademark("")> 

<Assembly: ComVisible(False)>

'The following GUID is for the ID of the typelib if this project is exposed to COM
<Assembly: Guid("fdd9dd60-de7a-4d50-b7bd-da475c545b42")> 

' Version information for an assembly consists of the following four values:
'
'      Major Version
'      Minor Version 
'      Build Number
'      Revision
'
' You can specify all the values or you can default the Build and Revision Numbers 
' by using the '*' as shown below:
' <Assembly: AssemblyVersion("1.0.*")> 

<Assembly: AssemblyVersion("1.0.0.0")>

<Assembly: InternalsVisibleTo("ZENMEFEN.TaskFactory.UpsertDestinationTests140")>
