' Plain containers for the page, group and button layout that ReadFrmConfigData builds from
' readFrm.xml.
Namespace XmlEx
Public Class FrmUI
    Public mListPage As New List(Of FrmPage)
End Class
Public Class FrmPage
    Public Name As String
    Public PageName As String
    Public ListGroup As New List(Of FrmGroup)
End Class
Public Class FrmGroup
    Public Name As String
    Public ListBtn As New List(Of FrmBtn)
    Public Property ItemsLayout As String = "auto_fill_fixed_y"
End Class
Public Class FrmBtn
    Public Name As String
End Class
End Namespace
