' Wraps a pole outline polyline with its layer and color. Non-circular profiles get colinear
' points merged at tolerance 1, while circular ones are stored as given. IsCircle, IsSpecial and
' IsBulgeAt all read the stored profile.
Imports CxFmCommon.Constant
Imports BelneVia.Geometry
Imports DorroVio.BeamInfo


Namespace CxFmLib
Public Class PoleEage
    Inherits BelneVia.Geometry.ApiObject

    Public Property Profile As MxDrawXLib.MxDrawPolyline
    Public Property Color As Integer

    Public Property Layer As String

    Public Property IsTagged As Boolean
    Public PoleProRecoWay As New List(Of Integer)

    Public Sub New(pProfile As MxDrawXLib.MxDrawPolyline, layerStr As String, pColor As Integer)
        MyBase.New()
        Dim copyPl As New MxDrawXLib.MxDrawPolyline
        ' Circular profiles skip merging and are stored as passed, not copied.
        If Not RaldaZa.MxBase.MxMath.PolylineUtil.IsCircle(pProfile) Then
            copyPl = RaldaZa.MxBase.MxMath.PolylineUtil.MergeColinearPoint(pProfile, 1)
        Else
            copyPl = pProfile
        End If
        Profile = copyPl
        Layer = layerStr
        Color = pColor
        SetApiObjctDefautId()
    End Sub


    Protected Overrides Function GetBoundingBox() As MxDrawXLib.MxDrawPoints
        Return Profile.GetBoundingBox2
    End Function
    Public Overrides Function Copy(Optional isDeep As Boolean = False) As BelneVia.Geometry.ApiObject
        Throw New NotImplementedException()
    End Function
    '柱子轮廓是否为圆
    Public ReadOnly Property IsCircle As Boolean
        Get
            ' Looks only at the first vertex's bulge, so a profile whose arcs start later reads as
            ' False here while IsBulgeAt returns True.
            Return Profile.GetBulgeAt(0) <> 0
        End Get
    End Property
    '大样轮廓是否是柱子和非柱子组合的轮廓
    Public ReadOnly Property IsSpecial As Boolean
        Get
            ' More than 4 vertices after merging. A closed rectangle with 4 vertices is not
            ' special, but 5 or more is.
            Return Profile.NumVerts > 4
        End Get
    End Property
    Public Property ListEntityId As New List(Of Long)
    Public Function IsBulgeAt() As Boolean
        ' Scans every vertex and returns True at the first nonzero bulge. A profile with no
        ' vertices returns False.
        For i = 0 To Profile.NumVerts - 1
            If Not Profile.GetBulgeAt(i) = 0 Then
                Return True
            Else
                Continue For
            End If
        Next
        Return False
    End Function

End Class

End Namespace
