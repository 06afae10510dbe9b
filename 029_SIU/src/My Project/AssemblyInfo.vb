Imports System.Runtime.CompilerServices

<Assembly: InternalsVisibleTo("SIU.Tests")>
