' The tests reach the designer's controls of the forms (Friend) to press their buttons.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("CxDrawingManage.Tests")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("AlvoRa.Tests")>
