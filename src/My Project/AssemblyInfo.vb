Imports System.Reflection
Imports System.Runtime.CompilerServices

<Assembly: AssemblyTitle("ZenlaRia")>
<Assembly: AssemblyDescription("Клиент станции мониторинга GSM-модулей охраны")>
<Assembly: AssemblyCompany("ZenlaRia")>
<Assembly: AssemblyProduct("ZenlaRia")>
<Assembly: AssemblyCopyright("Copyright © ZenlaRia 2026")>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
<Assembly: InternalsVisibleTo("ZenlaRia.Tests")>
