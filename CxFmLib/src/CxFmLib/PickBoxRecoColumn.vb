' Declares an empty public class in the CxFmLib namespace with no members.
Imports System.Windows.Forms
Imports DevExpress.XtraVerticalGrid
Imports CadLib
Namespace CxFmLib
Public Class PickBoxRecoColumn
End Class
End Namespace
