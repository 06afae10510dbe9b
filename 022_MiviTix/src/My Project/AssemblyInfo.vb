Imports System.Reflection
Imports System.Runtime.CompilerServices

<Assembly: AssemblyTitle("MiviTix.GPS")>
<Assembly: AssemblyDescription("GPS Hardware Configuration Interface")>
<Assembly: AssemblyVersion("1.0.25.0")>

' The GPSConfigure dialog is Friend: its example host and tests open it.
<Assembly: InternalsVisibleTo("GPSExample")>
<Assembly: InternalsVisibleTo("MiviTix.GPS.Tests")>
<Assembly: InternalsVisibleTo("PTIncidentOCX")>
<Assembly: InternalsVisibleTo("MiviTix.MACPHeader")>
