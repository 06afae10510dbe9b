Imports System.Reflection
Imports System.Runtime.InteropServices

' Information about this assembly is defined by the following attributes. 
' Change them to the values specific to your project.

<Assembly: AssemblyTitle("PriroDor")> 
<Assembly: AssemblyDescription("Audio video capturing and editing.")> 
<Assembly: AssemblyCompany("WelveRia")> 
<Assembly: AssemblyProduct("PriroDor")> ' Do not use diacritic or unicode characters in this value.
<Assembly: AssemblyCopyright("Copyright (c) 2013 WelveRia")> 
<Assembly: AssemblyTrademark("")> 

<Assembly: ComVisible(False)>

'The following GUID is for the ID of the typelib if this project is exposed to COM
<Assembly: Guid("50faa274-f61c-4fde-8973-497bbce184b7")> 

' Version information for an assembly consists of the following four values:
'
'      Major Version
'      Minor Version 
'      Build Number
'      Revision
'
' You can specify all the values or you can default the Build and Revision Numbers 
' by using the '*' as shown below:
<Assembly: AssemblyVersion("1.0.19.0")> 
<Assembly: AssemblyFileVersion("1.0.19.0")> 
