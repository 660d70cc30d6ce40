Imports System.Reflection
Imports System.Runtime.InteropServices

' Information about this assembly is defined by the following attributes.
' Change them to the values specific to your project.

<Assembly: AssemblyTitle("SDKCore10")> 
<Assembly: AssemblyDescription("")> 
<Assembly: AssemblyCompany("IxlaTra")> 
<Assembly: AssemblyProduct("SDKCore10")> 
<Assembly: AssemblyCopyright("Copyright © IxlaTra.com, Inc. 2015")> 
<Assembly: AssemblyTrademark("CORE")> 

<Assembly: ComVisible(False)>

'The following GUID is for the ID of the typelib if this project is exposed to COM
<Assembly: Guid("f2e27312-fc1f-4b5b-a85b-9639fc7e5f52")> 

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
<Assembly: AssemblyFileVersion("1.0.0.0")> 
