' Declares a public class with no members or behaviour.
Imports System.Drawing.Imaging

Public Class DrawingProperty
   
End Class
