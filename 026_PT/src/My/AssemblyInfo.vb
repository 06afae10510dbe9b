Imports System.Reflection

' GenFuncs.Version6OrLaterLicensing reads the major version: Prisma 2 and later use the v6 licensing.
<Assembly: AssemblyTitle("LorriLia Prisma")>
<Assembly: AssemblyProduct("LorriLia Prisma")>
<Assembly: AssemblyCompany("Mirelia Technologies")>
<Assembly: AssemblyCopyright("Copyright © Mirelia Technologies")>
<Assembly: AssemblyVersion("2.0.0.0")>
<Assembly: AssemblyFileVersion("2.0.0.0")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Prisma.Tests")>
