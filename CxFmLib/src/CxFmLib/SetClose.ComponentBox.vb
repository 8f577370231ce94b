' Adds to SetClose a nested box type that pairs a bounding box with a CAD entity and its polyline.
' It also adds a point test that reports whether a point falls inside the profile polygon of any
' component in a list.
Imports BelneVia
Imports CxFmFunctionLibraryDM
Imports RenraRio
Imports RenraRio.DB
Imports CydeTro
Imports RebarChange
Imports CxFmCommon.Log
Imports RaldaZa.MxBase
Imports CadLib

Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraVerticalGrid.Rows
Imports DevExpress.XtraEditors
Imports DevExpress.XtraVerticalGrid.Events
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraVerticalGrid.ViewInfo

Imports MxDrawXLib
Imports RenraRio.XDbInstance
Imports DevExpress.XtraTreeList.Nodes
Imports BelneVia.Box

Namespace CxFmLib
Partial Public Class SetClose

#Region "内部类"
    ''' <summary>
    ''' A CxBox built from min and max corner points. The entity and polyline fields are public and
    ''' are not set by the constructor.
    ''' </summary>
    Public Class ComponentBox
        Inherits CxBox

        Public mEntity As MxDrawEntity
        Public mPolyline As MxDrawPolyline


        Public Sub New(ByVal minPt As MxDrawPoint, ByVal mMaxpt As MxDrawPoint)
            MyBase.New(minPt, mMaxpt)

        End Sub


    End Class
#End Region


    ''' <summary>
    ''' 根据点过滤构件
    ''' </summary>
    ''' <param name="judgePt"></param>
    ''' <param name="listCus"></param>
    ''' <returns></returns>
    Private Function FilterCusByPoint(ByVal judgePt As MxDrawPoint, ByRef listCus As List(Of MxDrawEntity)) As Boolean

        ' Stops at the first component whose profile contains the point. An empty list returns
        ' False.
        For i As Integer = 0 To listCus.Count - 1

            Dim pBeamProfile As MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, listCus(i))

            ' Each component's profile polyline is fetched from the CAD object and tested with the
            ' containment check.
            Dim flag As Boolean = MxMath.PolylineUtil.IsPointInPolygon2(judgePt, pBeamProfile, 1.0)
            If flag Then
                Return True
            End If

        Next
        Return False
    End Function


End Class
End Namespace
