Imports System.Runtime.CompilerServices

<Assembly: InternalsVisibleTo("MiviTix.Comm.Tests")>
