' Draws a mirror preview for a command and gathers pole and brick wall outlines inside a rectangle
' on one floor. During dynamic drawing, MirroFun shows a mirrored copy of ConstructBlock across
' the line from basePt to the cursor, plus that line, until basePt1 is set. The GraphyUtil helpers
' build a layer name from the graph prefix, floor number and component suffix, then filter
' polylines in the rectangle on that layer. Each custom entity found is turned into its profile
' geometry.
Imports BelneVia.Command
Imports FenreNexCommon.UI
Imports FenreNexCommon.UI.BarExtension
Imports RenraRio.XDbSymble
Imports FenreNexFunctionLibraryDM.Graphy
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraBars
Imports MxDrawXLib

Imports System.Windows.Forms
Imports BelneVia
Imports RenraRio.UI
Imports NetExtension

Imports CadEnumType
Imports RaldaZa.MxBase
Imports ZenriRen

Namespace CxFmLib
Partial Public Class GeneralFunction
    Partial Private Class MirroFun
        Inherits ExcuteSingleCmdBase
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)

            ' The preview runs only after the base point is picked and before the second point is
            ' fixed.
            If basePt IsNot Nothing AndAlso ConstructBlock IsNot Nothing Then
                If basePt1 Is Nothing Then
                    Dim mpt As New MxDrawPoint
                    mpt.x = e.dX
                    mpt.y = e.dY

                    Dim nent As MxDrawEntity = ConstructBlock.Clone
                    nent.Mirror(basePt, mpt)

                    Dim wd As MxDrawWorldDraw = e.pWorldDraw
                    wd.DrawEntity(nent)

                    wd.DrawLine(basePt.x, basePt.y, mpt.x, mpt.y)
                End If
            End If
        End Sub




        Public Overrides Function GetName() As String
            '设定一个短的名字，提供快捷指令。
            Return "镜像"
        End Function
    End Class


End Class

Public Class GeneralFunctionBarUi
    Public Shared BtnPyGraphical As BarEditItem
    Public Shared BtnPyNum As BarEditItem
    Public Shared BtnPyLable As BarStaticItem
    Public Shared BtnPyEdit As BarEditItem

    Public Shared BtnPyCopy As BarEditItem


End Class


Public Class GraphyUtil


    Public Shared Function GetPoleEageLineByRect(minPt As MxDrawPoint, maxPt As MxDrawPoint, floorNum As Integer) As List(Of MxDrawPolyline)

        ' The floor number goes between prefix and suffix, so floor 3 selects prefix & "3" & Pole.
        Dim selLay$ = XStructGraphy.GraphyPreName & floorNum & XStructGraphy.Pole
        Dim selEnts = MxGraphic.GraphicFilter.GetEntityOfRect(minPt, maxPt, selLay, Enum_BaseType.MxDrawPolyline_2 & "", True, False)
        ' With no selection this returns Nothing, while the brick wall helper returns an empty
        ' list.
        If selEnts Is Nothing Then Return Nothing

        Dim lstPole As New List(Of MxDrawPolyline)
        For Each pole As MxDrawCustomEntity In selEnts
            Dim pole_World = RenraRio.XComponentParam.GetComponentProfle(m_DbM.CptCadObj, pole)
            ' Only the first vertex's bulge is tested: a straight first segment keeps the profile
            ' as it is, and an arc there gets a box outline instead.
            If pole_World.GetBulgeAt(0) = 0 Then
                lstPole.Add(pole_World)
            Else
                Dim newPoly = New MxDrawPolyline()
                Dim bound = pole_World.GetBoundingBox2
                ' The four corners run bound(0), (bound(1).x, bound(0).y), bound(1), (bound(0).x,
                ' bound(1).y); bounds (0,0) and (400,600) give (0,0), (400,0), (400,600), (0,600),
                ' closed into a rectangle.
                newPoly.AddVertexAt(bound(0), 0, -1, -1)
                newPoly.AddVertexAt(MxGraphic.GraphicConstruct.ConstructPoint(bound(1).x, bound(0).y, 0), 0, -1, -1)
                newPoly.AddVertexAt(bound(1), 0, -1, -1)
                newPoly.AddVertexAt(MxGraphic.GraphicConstruct.ConstructPoint(bound(0).x, bound(1).y, 0), 0, -1, -1)
                newPoly.IsClosedStatus = True

                lstPole.Add(newPoly)
            End If
        Next
        Return lstPole
    End Function


    Public Shared Function GetBrickWallEageLineByRect(minPt As MxDrawPoint, maxPt As MxDrawPoint, floorNum As Integer) As List(Of MxDrawPolyline)
        Dim lstBrickWallBig As New List(Of MxDrawPolyline)

        Dim selLay$ = XStructGraphy.GraphyPreName & floorNum & XStructGraphy.BrickWall
        Dim selEnts = MxGraphic.GraphicFilter.GetEntityOfRect(minPt, maxPt, selLay, Enum_BaseType.MxDrawPolyline_2 & "", True, False)
        If selEnts Is Nothing Then Return lstBrickWallBig

        ' Entities with no curve profile are skipped, so the list may hold fewer items than were
        ' selected.
        For Each ent As MxDrawCustomEntity In selEnts
            Dim bwbCurve = RenraRio.XComponentParam.GetCurveComponentProfle(m_DbM.CptCadObj, ent)
            If bwbCurve Is Nothing Then
                Continue For
            End If
            Dim ang As Double = RenraRio.XComponentParam.GetCurveComponentAng(m_DbM.CptCadObj, ent.ObjectId)
            ' The angle is run through RadianToAngle and stored as xdata on the curve under
            ' CencerAng, so later code can read it from the curve alone.
            bwbCurve.SetxDataDouble(RaldaZa.Constant.ConstXData.CencerAng, 0, MxMath.GeometryMath.RadianToAngle( ang))
            lstBrickWallBig.Add(bwbCurve)
        Next

        Return lstBrickWallBig
    End Function
End Class
End Namespace
