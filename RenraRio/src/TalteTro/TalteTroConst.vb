Imports MxDrawXLib

' The keys and helpers the custom-entity handlers (Cx_*CustomEntityEvent, CustomBeam, CustomXSymble,
' CustomEntityEx) read; their own files are not among the sources. A key a handler reads is the key
' the symbol or instance code writes, where that code is in this part.

''' <summary>
''' Keys of the symbol data read back by CustomXSymble (the same keys XSymble and XElementBase write).
''' </summary>
Public Module CustomXSymbleKeys
    Public Const ACusto_ElementGuid As String = XDbSymble.XConstKey.Guid
    Public Const ACusto_Width As String = XDbSymble.XConstKey.Width
    Public Const ACusto_Height As String = XDbSymble.XConstKey.Height
    Public Const ACusto_PointCount As String = XDbSymble.DxConst.NumVerts
    Public Const ACusto_Point As String = XDbSymble.DxConst.Point
    Public Const ACusto_bulge As String = XDbSymble.DxConst.BulgeNum
    Public Const ACusto_RaftThickness As String = XDbSymble.XConstKey.Think
    Public Const ACusto_Offset As String = XDbSymble.XConstKey.LevelOffset

    ''' <summary>
    ''' Keys of the board-rebar entity: its origin and end, the four outline points and bulges, and data slots.
    ''' </summary>
    Public Const ParamIndexOrg As String = "ParamIndexOrg"
    Public Const ParamIndexEnd As String = "ParamIndexEnd"
    Public Const ParamIndexPt1 As String = "ParamIndexPt1"
    Public Const ParamIndexPt4 As String = "ParamIndexPt4"
    Public Const ParamIndexBul1 As String = "ParamIndexBul1"
    Public Const ParamIndexBul2 As String = "ParamIndexBul2"
    Public Const ParamIndexBul3 As String = "ParamIndexBul3"
    Public Const ParamIndexBul4 As String = "ParamIndexBul4"
    Public Const ParamIndexData3 As String = "ParamIndexData3"
    Public Const ParamIndexData4 As String = "ParamIndexData4"
    Public Const ParamIndexData5 As String = "ParamIndexData5"
    Public Const ParamIndexData6 As String = "ParamIndexData6"
    Public Const ParamIndexData7 As String = "ParamIndexData7"
    Public Const ParamIndexData8 As String = "ParamIndexData8"

    ''' <summary>
    ''' The key a beam-entity field is stored under: the field's name.
    ''' </summary>
    Public Function PropertyToString(ByVal field As EnCustomBeam) As String
        Return field.ToString()
    End Function
End Module

''' <summary>
''' Fields of the beam custom entity (CustomBeam).
''' </summary>
Public Enum EnCustomBeam
    CB_Start
    CB_EndPoint
    CB_Width
    CB_Height
    CB_RightLeftOffset
    CB_EntityCount
    CB_EntityID
End Enum

''' <summary>
''' Keys of the beam-rebar entities and the rebar kinds they draw.
''' </summary>
Public NotInheritable Class CxDefine
    Public Const BeamRebarTypeXData As String = XGlobalStrBase.g_cad_rebar_type
    Public Const XBaseComponentToXIndex As String = XGlobalStrBase.g_linkBeamHandleKey
    Public Const BeamRebarSpanIndexXData As String = XGlobalStrBase.g_spanNumKey
    Public Const beamGJUp As String = "箍筋上"
    Public Const beamGJDown As String = "箍筋下"
    Public Const beamHExtend As String = "支座负筋"
    Public Const beamBL As String = "架立筋"
    Public Const beamSL As String = GlobalStrBase.g_Sidesteel
    Public Const beamEE As String = GlobalStrBase.g_Busbar
    Public Const beamEELX As String = GlobalStrBase.g_ZhuJin
    Public Const beamConstructRebar As String = "构造筋"
End Class

Public NotInheritable Class XComponentDefine
    Public Const beamType As String = ComponentNameType.BeamType
    Public Const foundationBeamType As String = ComponentNameType.JclType
End Class

''' <summary>
''' Keys of the axis entity.
''' </summary>
Public NotInheritable Class BaseCxAxis
    Public Const PT1 As String = "PT1"
    Public Const PT2 As String = "PT2"
    Public Const ANGLE1 As String = "ANGLE1"
    Public Const NAME As String = "NAME"
    Public Const COL_ENDCIRCLESHOW As String = "COL_ENDCIRCLESHOW"
    ''' <summary>An axis named so is drawn with a wide line.</summary>
    Public Const SIZE_NANME_TYPE3 As String = "TYPE3"
End Class

''' <summary>
''' Keys and kinds of the curve entities (CustomEntityEx). The outline's count, vertices and bulges are
''' the keys DrawXInstance writes ("nCount", "ptVertex" + n, "dBulge" + n); an opening's point is the
''' one DrawDoorWindowHole writes.
''' </summary>
Public NotInheritable Class DataResName
    Public Const ENTITY_CURVE_VER_LENGTH As String = "nCount"
    Public Const ENTITY_CURVE_VER_POINT As String = "ptVertex"
    Public Const ENTITY_CURVE_VER_BULGE As String = "dBulge"
    Public Const ENTITY_CURVE_NEXT_POINT As String = "ENTITY_CURVE_NEXT_POINT"
    Public Const ENTITY_CURVE_BACK_POINT As String = "ENTITY_CURVE_BACK_POINT"
    Public Const ENTITY_DP_POINT As String = DoorWindowHoleKeys.埃服服服
    Public Const CURVE_BEAM_COMPONENT As String = ComponentNameType.BeamType
    Public Const CURVE_BASEPLATE_COMPONENT As String = ComponentNameType.JclType
End Class

''' <summary>
''' Keys of the board entity (its outline is stored as "polyline" + n).
''' </summary>
Public NotInheritable Class CustomBoardEntity
    Public Const FieldCusNum As String = "FieldCusNum"
    Public Const FieldBulge As String = "FieldBulge"
    Public Const FieldWidenDistance As String = "FieldWidenDistance"
    ''' <summary>-1: the board is filled from a picked point inside a circle.</summary>
    Public Const FieldFillType As String = "FieldFillType"
    Public Const FieldCirclePt As String = "FieldCirclePt"
    Public Const FieldClickPt As String = "FieldClickPt"
End Class

''' <summary>
''' The board-rebar symbol kinds whose grips and text points the handler moves.
''' </summary>
Public NotInheritable Class ConstCxBoardRebarEntity
    Public Const SlabRebarAtLen As String = ComponentNameType.BoardbfjType
    Public Const SlabRebarUpLen As String = ComponentNameType.BoardkbmjType
    Public Const SlabRebarAt1 As String = ComponentNameType.BoardmjType
    Public Const SlabRebarBt2 As String = ComponentNameType.BoarddjType
End Class

''' <summary>
''' The sides BelneVia.MxDbOperation.JudgePtOrientation names (the RaldaZa.MxBase.MDM.Common values).
''' </summary>
Public NotInheritable Class ConstCxMath
    Public Const OrientationTypeLeft As String = RaldaZa.MxBase.MDM.Common.COMMON_POINT_LEFT
    Public Const OrientationTypeRight As String = RaldaZa.MxBase.MDM.Common.COMMON_POINT_RIGHT
End Class

''' <summary>
''' Keys of the outline a handler explodes to a hatch (the curve entity's, as in DataResName), and the
''' flag property of that hatch.
''' </summary>
Public NotInheritable Class PubGreffDef
    Public Const gstrCusPointCount As String = DataResName.ENTITY_CURVE_VER_LENGTH
    Public Const gstrCusPoint As String = DataResName.ENTITY_CURVE_VER_POINT
    Public Const gstrCusBulge As String = DataResName.ENTITY_CURVE_VER_BULGE
    Public Const gstrGreffEntityFlagExpName As String = "GreffEntityFlag"
End Class

Public Enum eExtendOption
    mxeExtendThisEntity = MCAD_McExtendOption.mcExtendThisEntity
    mxeExtendBothEntity = MCAD_McExtendOption.mcExtendBoth
End Enum

Public Enum eOsnapMode
    gcMcOsModeMid = 2
End Enum

Public Enum eDraworder
    mxeDraworderHatch = 1
End Enum

''' <summary>
''' Plan outlines of doors and windows in a wall: width along the wall, wall thickness across it,
''' centred on the insertion point and turned by the wall's angle.
''' </summary>
Public NotInheritable Class CreateGraphy
    Private Sub New()
    End Sub

    ''' <summary>A closed rectangle with the door leaf drawn across it from one jamb.</summary>
    Public Shared Function GetDoorProfile(ByVal wallThick As Double, ByVal width As Double, ByVal pt As MxDrawPoint, ByVal angle As Double) As MxDrawPolyline
        Dim c = Corners(wallThick, width, pt, angle)
        Dim pl As MxDrawPolyline = New MxDrawPolylineClass()
        For Each p In c
            pl.AddVertexAt(p)
        Next
        pl.AddVertexAt(c(0))
        pl.AddVertexAt(c(2))
        Return pl
    End Function

    ''' <summary>A closed rectangle with the glass line along the wall's middle.</summary>
    Public Shared Function GetWindowProfile(ByVal wallThick As Double, ByVal width As Double, ByVal pt As MxDrawPoint, ByVal angle As Double) As MxDrawPolyline
        Dim c = Corners(wallThick, width, pt, angle)
        Dim pl As MxDrawPolyline = New MxDrawPolylineClass()
        For Each p In c
            pl.AddVertexAt(p)
        Next
        pl.AddVertexAt(c(0))
        pl.AddVertexAt(Mid(c(0), c(3)))
        pl.AddVertexAt(Mid(c(1), c(2)))
        Return pl
    End Function

    Private Shared Function Mid(ByVal a As MxDrawPoint, ByVal b As MxDrawPoint) As MxDrawPoint
        Dim p As MxDrawPoint = New MxDrawPointClass()
        p.x = (a.x + b.x) / 2 : p.y = (a.y + b.y) / 2
        Return p
    End Function

    Private Shared Function Corners(ByVal wallThick As Double, ByVal width As Double, ByVal pt As MxDrawPoint, ByVal angle As Double) As MxDrawPoint()
        Dim ux = Math.Cos(angle), uy = Math.Sin(angle)
        Dim hw = width / 2, ht = wallThick / 2
        Dim res(3) As MxDrawPoint
        Dim sgn = {New Double() {-1, -1}, New Double() {1, -1}, New Double() {1, 1}, New Double() {-1, 1}}
        For i = 0 To 3
            Dim p As MxDrawPoint = New MxDrawPointClass()
            p.x = pt.x + sgn(i)(0) * hw * ux - sgn(i)(1) * ht * uy
            p.y = pt.y + sgn(i)(0) * hw * uy + sgn(i)(1) * ht * ux
            res(i) = p
        Next
        Return res
    End Function
End Class

Namespace TalteTro
    ''' <summary>
    ''' Helpers of the axis handler.
    ''' </summary>
    Public Module CxAxisTool
        ''' <summary>
        ''' Radius of the bubble drawn at an axis end (Cx_AxisCustomEntityEvent.DrawCircle).
        ''' </summary>
        Public Const AxisCircleRadius As Double = 500

        ''' <summary>
        ''' The centres of the end bubbles: one radius beyond each end of the axis, along its line.
        ''' </summary>
        Public Sub GetCircleCenterPt(ByVal poly As MxDrawPolyline, ByVal ptS As MxDrawPoint, ByVal ptE As MxDrawPoint)
            Dim s As MxDrawPoint = poly.GetStartPoint()
            Dim e As MxDrawPoint = poly.GetEndPoint()
            Dim len = Math.Sqrt((e.x - s.x) ^ 2 + (e.y - s.y) ^ 2)
            If len = 0 Then
                ptS.x = s.x : ptS.y = s.y : ptE.x = e.x : ptE.y = e.y
                Return
            End If
            Dim ux = (e.x - s.x) / len, uy = (e.y - s.y) / len
            ptS.x = s.x - ux * AxisCircleRadius : ptS.y = s.y - uy * AxisCircleRadius
            ptE.x = e.x + ux * AxisCircleRadius : ptE.y = e.y + uy * AxisCircleRadius
        End Sub
    End Module
End Namespace
