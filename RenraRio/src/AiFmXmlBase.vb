' Keeps parent-child links between XML-serializable entities and writes an entity tree to an XML
' file. AiFmXmlBase lets a subclass expose its child list through DataItems, and Add links each
' new child back to its owner. Parent is excluded from XML, so Save does not write the links.
' SetParentValue rebuilds them by reflection, walking list-valued properties downward from an
' entity. Save serializes the whole object under its runtime type.
Imports System.Xml
Imports System.ComponentModel
Public MustInherit Class AiFmXmlBase
    ''' <summary>
    ''' 父级实体
    ''' </summary>
    <Xml.Serialization.XmlIgnore,
    Browsable(False)>
    Public Property Parent As AiFmXmlBase

    ''' <summary>
    ''' Subclasses that hold children override this to return their list. Add and Remove call it
    ''' directly, so on a type that keeps this base version they raise a NullReferenceException.
    ''' </summary>
    Protected Overridable Function DataItems() As IList
        Return Nothing
    End Function
    ''' <summary>
    ''' 新增一个集合中的内容
    ''' </summary>
    Public Function Add(ByVal value As AiFmXmlBase) As Integer
        Dim indexAdd As Integer = DataItems.Add(value)
        ' The item is read back through the index returned by IList.Add, and its Parent is pointed
        ' at this owner.
        CType(DataItems(indexAdd), AiFmXmlBase).Parent = Me
        Return indexAdd
    End Function
    Public Sub Remove(ByVal value As AiFmXmlBase)
        DataItems.Remove(value)
    End Sub
End Class
Public Class AiFmXmlSerialize
    Inherits AiFmXmlBase
    Protected XmlPath As String
    ''' <summary>
    ''' Sets value.Parent to valueObj when valueObj is given. It then recurses into every item of
    ''' each IList property, passing value as the parent. Scalar properties are skipped.
    ''' </summary>
    Public Sub SetParentValue(ByVal value As Object, ByVal valueObj As Object)
        Try
            If valueObj IsNot Nothing Then
                Dim prov As System.Reflection.PropertyInfo = value.GetType().GetProperty("Parent")
                If prov IsNot Nothing Then
                    prov.SetValue(value, valueObj)
                End If
            End If
            ' Objects without a Parent property end the walk here, so their own properties and
            ' lists are never visited.
            Dim pro As System.Reflection.PropertyInfo = value.GetType().GetProperty("Parent")
            If pro Is Nothing Then
                Exit Sub
            End If
            Dim pros As System.Reflection.PropertyInfo() = value.GetType().GetProperties()
            For Each pro In pros
                If pro.Name = "Parent" Then
                    Continue For
                End If
                Dim proObj As Object = pro.GetValue(value)
                If proObj Is Nothing Then
                    Continue For
                End If
                If TypeOf proObj Is IList Then
                    For Each itemList In CType(proObj, IList)
                        SetParentValue(itemList, value)
                    Next
                Else
                    Dim tye As Type = proObj.GetType()
                    ' A non-list value is descended into only when its type name contains
                    ' "ObservableCollection" and it has a Parent property.
                    If tye.FullName.Contains("ObservableCollection") Then
                        Dim pro1 As System.Reflection.PropertyInfo = tye.GetProperty("Parent")
                        If pro1 IsNot Nothing Then
                            SetParentValue(proObj, value)
                        End If
                        Continue For
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any exception ends the whole walk, and its stack trace and message are shown in a
            ' message box.
            MsgBox(ex.StackTrace + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' 保存至文件中
    ''' </summary>
    Public Sub Save()
        ' XmlPath must be set before Save; XmlWriter.Create writes to that path.
        Using xw As XmlWriter = XmlWriter.Create(XmlPath)
            Dim xsn As New Xml.Serialization.XmlSerializerNamespaces()
            xsn.Add("", "")
            Dim xs As New Xml.Serialization.XmlSerializer(Me.GetType())
            xs.Serialize(xw, Me)
        End Using
    End Sub
End Class
