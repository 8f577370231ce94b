' Event data for an attribute refresh: an array of XElementBase plus flags for whether the name
' and the properties changed. IsSymble, IsIntance and GetFullName inspect only the first element,
' so their answers speak for the whole array only as far as the other entries match it.
Imports RenraRio.CxFloor
Imports RenraRio.CxXElement.XElementBase
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble

Namespace CxEvent

    Public Class RefreshLookUpAttrEventArgs
        Inherits CxEventArgs
        ''' <summary>
        ''' 修改属性的元素集合
        ''' </summary>
        ''' <returns></returns>
        Public Property XElems As XElementBase()

        ''' <summary>
        ''' 是否修改了名称
        ''' </summary>
        ''' <returns></returns>
        Public Property IsNameChange As Boolean

        ''' <summary>
        ''' 是否修修改属性
        ''' </summary>
        ''' <returns></returns>
        Public Property IsPropertyChange As Boolean

        Sub New(ByVal pElems As XElementBase(), ByVal pNameChange As Boolean, ByVal pPropertyChange As Boolean)
            XElems = pElems
            IsPropertyChange = pPropertyChange
            IsNameChange = pNameChange
        End Sub

        ''' <summary>
        ''' 是否基本图形
        ''' </summary>
        ''' <returns></returns>
        Public Function IsSymble() As Boolean
            ' An empty XElems throws IndexOutOfRangeException and a Nothing one throws
            ' NullReferenceException; IsIntance and GetFullName share this precondition.
            If TypeOf XElems(0) Is XSymble Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' 是否实例图形
        ''' </summary>
        ''' <returns></returns>
        Public Function IsIntance() As Boolean
            ' The two type checks are separate, so a first element that is neither XSymble nor
            ' XInstance makes both methods return False.
            If TypeOf XElems(0) Is XInstance Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' 得到名称
        ''' </summary>
        ''' <returns></returns>
        Public Function GetFullName() As String
            Return XElems(0).FullName
        End Function
    End Class

End Namespace
