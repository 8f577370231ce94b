' The program's tests reach its application state (MdlCommonDeclare) and the main window's items.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("011_AlvoRa.Tests")>
