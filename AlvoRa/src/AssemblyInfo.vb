Imports System.Reflection

' The program's title, version and copyright, as the About window (AboutForm) shows them.
<Assembly: AssemblyTitle("AlvoRa")>
<Assembly: AssemblyCopyright("Copyright © 2019")>
<Assembly: AssemblyVersion("1.0.0.0")>

' The program's tests reach its application state (MdlCommonDeclare) and the main window's items.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("AlvoRa.Tests")>
