// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): lets the control stand-in (AxMxDrawXLib) reach the drawing's internals.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("AxMxDrawXLib")]
