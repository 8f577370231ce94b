' The tests reach the designer's controls of the forms (Friend) to press their buttons.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("009_CxDrawingManage.Tests")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("011_AlvoRa.Tests")>
