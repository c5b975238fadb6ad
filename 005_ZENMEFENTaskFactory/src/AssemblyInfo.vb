Imports System.Reflection

' General Information about an assembly is controlled through the following 
' set of attributes. Change these attribute values to modify the information
' associated with an assembly.
<Assembly: AssemblyTitle("ZENMEFEN.TaskFactory.SharepointDestination.dll")> 
<Assembly: AssemblyDescription("Sends data to a Sharepoint List.")> 
<Assembly: AssemblyConfiguration("")> 
<Assembly: AssemblyCompany("Example Software")> 
<Assembly: AssemblyProduct("ZENMEFEN.TaskFactory")> 
<Assembly: AssemblyCopyright("")> 
<Assembly: AssemblyTrademark("")> 
<Assembly: AssemblyCulture("")> 

' Version information for an assembly consists of the following four values:
'
'      Major Version
'      Minor Version 
'      Build Number
'      Revision
'
' You can specify all the values or you can default the Revision and Build Numbers 
' by using the '*' as shown below:
<Assembly: AssemblyVersion("1.0.0.0")> 
<Assembly: AssemblyFileVersion("1.0.0.0")> 
