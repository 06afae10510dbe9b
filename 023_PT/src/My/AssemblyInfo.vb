Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

' Company and title name the registry key (HKLM\SOFTWARE\Example Software\LorriLia Library Agent,
' read by General.GetRegValue and written by General.SetRegValue), the staging-paths file and
' the log folders.
<Assembly: AssemblyTitle("LorriLia Library Agent")>
<Assembly: AssemblyDescription("LorriLia Library Agent")>
<Assembly: AssemblyCompany("Example Software")>
<Assembly: AssemblyProduct("LorriLia Library Agent")>
<Assembly: AssemblyCopyright("")>
<Assembly: ComVisible(False)>
<Assembly: AssemblyVersion("3.2.0.1")>
<Assembly: AssemblyFileVersion("3.2.0.1")>

' 026 (Prisma) and 027 (PTLorriLia) use this part's Friend members (frmLicense, NETLog).
<Assembly: InternalsVisibleTo("Prisma")>
<Assembly: InternalsVisibleTo("PTLorriLia")>
<Assembly: InternalsVisibleTo("LibraryAgent.Tests")>
