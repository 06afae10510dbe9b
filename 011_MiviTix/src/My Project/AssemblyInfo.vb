Imports System.Reflection

' Common.GetRegValue reads HKLM\SOFTWARE\<company>\<title>, the key that SetRegValue writes.
<Assembly: AssemblyCompany("VelviRix")>
<Assembly: AssemblyTitle("LorriLia Library Agent")>
<Assembly: AssemblyProduct("MiviTix.Common")>
<Assembly: AssemblyVersion("1.0.0.0")>
