' Base class for geometry objects that carry an Id, a soft erased flag and a lazily cached
' bounding box. Subclasses supply GetBoundingBox and Copy. Ids come either from SetApiObjctId or
' from a shared counter.
Imports BelneVia.Box
Imports MxDrawXLib

Namespace Geometry

    Public MustInherit Class ApiObject

        Private _IsErase As Boolean

        Public ReadOnly Property IsErased As Boolean
            Get
                Return _IsErase
            End Get
        End Property

        Public Sub Erased()
            _IsErase = True
        End Sub

        Friend Sub UnErased()
            _IsErase = False
        End Sub

        Public Function GetCxBox() As CxBox
            If pBox Is Nothing Then
                Dim box = GetBoundingBox()
                ' When GetBoundingBox returns Nothing, the method returns a fresh empty CxBox
                ' without caching it, so a later call asks the subclass again.
                If box Is Nothing Then
                    Return New CxBox
                End If
                pBox = New CxBox(box.Item(0), box.Item(1))
            End If
            Return pBox
        End Function

        ''' <summary>
        ''' 获取外包框
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Friend MustOverride Function GetBoundingBox() As MxDrawPoints
        ''' <summary>
        ''' 拷贝构件对象，拷贝构件要重写
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride Function Copy(Optional ByVal isDeep As Boolean = False) As ApiObject

        Public ReadOnly Property Id As Long

        Private pBox As CxBox

        Private Shared _MaxId As Integer

        Protected Sub SetApiObjctId(ByVal id As Long)
            _Id = id
        End Sub

        Protected Sub SetApiObjctDefautId()
            _Id = GetMaxId()
        End Sub

        ''' <summary>
        ''' The counter is shared by all subclasses and starts at zero, so the first default Id is 1
        ''' and the next is 2.
        ''' </summary>
        Private Shared Function GetMaxId() As Integer
            _MaxId = _MaxId + 1
            Return _MaxId
        End Function
    End Class
End Namespace
