Imports System.Reflection
Imports System.Runtime.InteropServices

#If VBC_VER >= 14 Then
' Information about this assembly is defined by the following attributes.
' Change them to the values specific to your project.

<Assembly: AssemblyTitle("ZalsaVio")> 
<Assembly: AssemblyDescription("")> 
<Assembly: AssemblyCompany("MimeLia, Inc.")> 
<Assembly: AssemblyProduct("ZalsaVio")> 
<Assembly: AssemblyCopyright("Copyright © MimeLia, Inc. 2010")> 
<Assembly: AssemblyTrademark("")> 

  
' The ComVisible attribute makes types in this assembly invisible to 
' COM components.  If you need to access a type in this assembly from
' COM, set the ComVisible attribute to true on that type.

<Assembly: ComVisible(False)> 
' The following GUID is the ID of the typelib if this project is exposed
' to COM

<Assembly: Guid("cc77b626-b4a3-495c-8da4-c7a9b01182d9")> 
  
#End If

' Version information for an assembly consists of the following four values:
'
'      Major Version
'      Minor Version 
'      Build Number
'      Revision
'
' You can specify all the values or you can set the default revision and build number
' by using the '*' as shown below:

<Assembly: AssemblyVersion("1.1.2018.117")> 
<Assembly: AssemblyFileVersion("1.1.2018.117")> 
