' Declares a callback that hands an implementer a Windows Forms tree node through Change.
Imports System.Windows.Forms
Public Interface ChangeInterface1

    Sub Change(ByVal node As System.Windows.Forms.TreeNode)
End Interface
