' Provides the base drawing-element classes that pair a CAD custom entity (mCus) with a symbol
' object (mXSymble). Descriptive properties such as name, type, floor and category are read from
' the symbol. Geometry, points, errors and block links are read from or written to the entity
' through XComponentParam and the data codes. SetData must run first, because nearly every member
' dereferences mCus or mXSymble. XInstancePoint adds insert point, rotation and mirror queries.
' XInstanceCurve stores start, end and bulge on the entity, recomputes the bulge when an endpoint
' moves, and builds its outline by offsetting the location curve.
Imports System.ComponentModel
Imports RaldaZa
Imports FenreNexCommon.Sort
Imports RenraRio.DB
Imports RenraRio.XDbSymble
Imports MxDrawXLib

Namespace XDbInstance
    Partial Public MustInherit Class XInstance
        Inherits XElementBase


        ''' <summary>
        ''' Assigned by SetData and replaced by ChangeXSymble. Only FloorId and FullName tolerate it
        ''' being Nothing; every other member that reads it assumes it is set.
        ''' </summary>
        Protected mXSymble As XSymble
        Public isThreeDimensionalModelCheckBz As Boolean = False

        ''' <summary>
        ''' Sets mCadObj from the symbol, then the entity, then the symbol. SetGuid runs only after
        ''' all three fields are assigned, and only when isSetGuid is True (the default).
        ''' </summary>
        Friend Sub SetData(sy As XSymble, pCus As MxDrawCustomEntity, Optional isSetGuid As Boolean = True)
            mCadObj = sy.GetCadObj
            mCus = pCus
            mXSymble = sy
            If isSetGuid Then
                SetGuid()
            End If
        End Sub

        Public NotOverridable Overrides Function GetRevitCategory() As String
            Return mXSymble.GetRevitCategory()
        End Function

        ''' <summary>
        ''' 构件类型
        ''' </summary>
        <Browsable(False)>
        Public Overrides ReadOnly Property ComponentType As String
            Get
                Return mXSymble.ComponentType
            End Get
        End Property

        <DisplayName("构件类型")>
        <RenraRio.TypeConverterEx.MultiSamePropertyReadonly()>
        <PropertyOrder(10)>
        <Category("构件属性")>
        Public Overrides ReadOnly Property ComponentTypeOutSide As String
            Get
                Return mXSymble.ComponentTypeOutSide
            End Get
        End Property

        ''' <summary>
        ''' 构件名称
        ''' </summary>
        <Browsable(False)>
        Public Overrides Property Name As String
            Get
                Return mXSymble.Name
            End Get
            Set(ByVal value As String)
                ' The name is stored on the symbol, not on the entity, so reading Name afterwards
                ' goes back to mXSymble.
                mXSymble.Name = value
                UpdateText()
            End Set
        End Property

        Protected Function UpdateText() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' 修改特征码
        ''' </summary>
        Sub ChangeXSymble(sy As XSymble)
            ' All three checks must pass, or an exception is thrown and nothing changes. The new
            ' symbol must have the same ComponentType, the same FloorId and the exact same runtime
            ' class. Only then is the symbol swapped and the entity's block name pointed at the
            ' new symbol's handle.
            If sy.ComponentType <> mXSymble.ComponentType Then
                Throw New Exception("构件类别不同,不能更换")
            End If
            If sy.FloorId <> mXSymble.FloorId Then
                Throw New Exception("楼层不同,不能更换")
            End If
            If sy.GetType.Equals(mXSymble.GetType) = False Then
                Throw New Exception("构件类型不一样，不能更改")
            End If
            mXSymble = sy
            XComponentParam.SetBlockName(mCus, sy.GetHandle())
        End Sub

        ''' <summary>
        ''' 修改特征码,同时修改sheetid,一定是 更换街区
        ''' </summary>
        Function ChangeXSymbleRe(sy As XSymble) As XInstance
            ' Only category and floor are checked; the runtime class is not compared. mXSymble on
            ' this object is never reassigned. The entity gets the new block name and sheet id,
            ' and a fresh XInstance is built from it, so callers must use the returned object
            ' rather than this one.
            If sy.ComponentType <> mXSymble.ComponentType Then
                Throw New Exception("构件类别不同,不能更换")
            End If
            If sy.FloorId <> mXSymble.FloorId Then
                Throw New Exception("楼层不同,不能更换")
            End If
            XComponentParam.SetBlockName(mCus, sy.GetHandle())
            mCus.SetLong(_Code_Data_Sheet, XElementGuidConfig.GetXElementRelativeId(sy.GetGuid()))
            Return XElementCreate.CreateAttrBase(mCadObj, mCus)
        End Function

        ''' <summary>
        ''' 在APP中获取构件的轮廓（用于台账输出，以及MXDRAW中构件轮廓不正确时的修正）
        ''' </summary>
        Public Overrides Function GetGeometry() As MxDrawPolyline
            ' The profile is computed from the entity itself. XInstanceCurve overrides this to
            ' build its outline from the location curve instead.
            Return XComponentParam.GetComponentProfle(m_DbM.CptCadObj, mCus)
        End Function

        ''' <summary>
        ''' 获取构件的实体
        ''' </summary>
        Public Function GetEntity() As MxDrawEntity
            Return mCus
        End Function

        Public Function GetXSymble() As XSymble
            Return mXSymble
        End Function

        ''' <summary>
        ''' 楼层
        ''' </summary>
        <Browsable(False)>
        Public Overrides ReadOnly Property FloorId As Integer
            Get
                ' Returns 0 when no symbol has been attached yet, rather than throwing.
                If mXSymble Is Nothing Then
                    Return 0
                Else
                    Return mXSymble.FloorId
                End If
            End Get
        End Property

        ''' <summary>
        ''' 全部特征
        ''' </summary>
        <Browsable(False)>
        Public NotOverridable Overrides ReadOnly Property FullName As String
            Get
                If mXSymble Is Nothing Then
                    Return Nothing
                Else
                    Return mXSymble.FullName
                End If
            End Get
        End Property

        ''' <summary>
        ''' 刷新构件 只重画自己及子元素，以及需要刷新的父元素
        ''' </summary>
        ''' <param name="isRefreshOther">是否刷新其他相关图元</param>
        Public Overrides Sub Refresh(Optional isRefreshOther As Boolean = False)
            ' The body only calls AssertWriteEnabled on the entity. isRefreshOther is not read
            ' here.
            mCus.AssertWriteEnabled()
        End Sub

        ''' <summary>
        ''' 获取构件的错误信息
        ''' </summary>
        Public Function GetErrors() As List(Of CptErrorType)
            ' Errors are derived from the entity, not from the symbol.
            Return CptErrorTypeUtil.GetError(mCus)
        End Function
    End Class

    ''' <summary>
    ''' 点构件
    ''' </summary>
    <TypeConverter(GetType(PropertySorter))>
    Public MustInherit Class XInstancePoint
        Inherits XInstance


        ''' <summary>
        ''' 得到插入点
        ''' </summary>
        Function GetInsertPt() As MxDrawPoint
            Return XComponentParam.GetPointComponentInsertPt(mCus)
        End Function

        ''' <summary>
        ''' 得到旋转角度
        ''' </summary>
        Public Function GetRotation() As Double
            ' The entity's transform matrix is read, and GetCoordSystem fills only its second
            ' output (the X axis). The other outputs are skipped by passing Nothing. The angle of
            ' that axis is returned as the rotation.
            Dim mat3d As MxDrawMatrix3d = XComponentParam.GetMatrixByEntity(mCus)
            Dim vec As MxDrawVector3d = New MxDrawVector3dClass()
            mat3d.GetCoordSystem(Nothing, vec, Nothing, Nothing)
            Return vec.Angle
        End Function

        ''' <summary>
        ''' 是否镜像
        ''' </summary>
        Function IsMirror() As Boolean
            Return XComponentParam.IsEntityMirror(mCus)
        End Function

    End Class


    ''' <summary>
    ''' 曲线构件
    ''' </summary>
    <TypeConverter(GetType(PropertySorter))>
    Public MustInherit Class XInstanceCurve
        Inherits XInstance


        ''' <summary>
        ''' 获取/设置起点 
        ''' </summary>
        <Browsable(False)>
        Public Property StartPt() As MxDrawPoint
            Get
                Return mCus.GetPoint(_Code_Data_startPt)
            End Get
            Set(value As MxDrawPoint)
                ' Both setters silently ignore a point closer than 50 to the opposite end. For
                ' example, with the end at (0,0), a start of (30,40) has distance exactly 50 and
                ' is accepted, but (30,39) is dropped.
                If value.DistanceTo(EndPt) < 50 Then Return
                mCus.SetPoint(_Code_Data_startPt, value)
            End Set
        End Property

        ''' <summary>
        ''' 获取/设置终点
        ''' </summary>
        <Browsable(False)>
        Public Property EndPt() As MxDrawPoint
            Get
                Return mCus.GetPoint(_Code_Data_EndPt)
            End Get
            Set(value As MxDrawPoint)
                If value.DistanceTo(StartPt) < 50 Then Return
                mCus.SetPoint(_Code_Data_EndPt, value)
            End Set
        End Property

        ''' <summary>
        ''' 获取/设置突度值
        ''' </summary>
        <Browsable(False)>
        Public Property Bulge() As Double
            Get
                ' A value of 0 means a straight segment. Otherwise the sign gives the arc's
                ' turning direction, as with polyline bulges.
                Return mCus.GetDouble(_Code_Data_Bulge)
            End Get
            Set(strValue As Double)
                mCus.SetDouble(_Code_Data_Bulge, strValue)
            End Set
        End Property

        ''' <summary>
        ''' For an arc, the new bulge is computed before StartPt is assigned, because pArc1 must be
        ''' built from the old start and end. If the center-to-sPt segment crosses the arc exactly
        ''' once, a middle point is taken on the arc: the intersection nearest the pedal point for
        ''' the new chord sPt-EndPt. The arc is then rebuilt through sPt, that point and EndPt.
        ''' Otherwise the old start becomes the arc's interior point. If the extended intersection
        ''' returns Nothing, newBulge stays 0 and the curve becomes straight.
        ''' </summary>
        Public Sub SetStartPt(ByVal sPt As MxDrawPoint)
            If Bulge <> 0 AndAlso sPt.DistanceTo(EndPt) >= 50 Then
                Dim newBulge As Double = 0
                Dim pArc1 As MxDrawArc = MxBase.MxGraphic.GraphicConstruct.ConstructArc(m_DbM.CptCadObj, StartPt, EndPt, Me.Bulge)
                Dim tLine As MxDrawLine = New MxDrawLine
                tLine.StartPoint = pArc1.Center
                tLine.EndPoint = sPt
                Dim tPts As MxDrawPoints = pArc1.IntersectWith(tLine, MCAD_McExtendOption.mcExtendNone)
                Dim tPed As MxDrawPoint
                If tPts IsNot Nothing AndAlso tPts.Count = 1 Then
                    tPed = MxBase.MxMath.GeometryMath.GetPedalPoint(pArc1.Center, sPt, EndPt)
                    tLine.StartPoint = pArc1.Center
                    tLine.EndPoint = tPed
                    tPts = pArc1.IntersectWith(tLine, MCAD_McExtendOption.mcExtendOtherEntity)
                    If tPts IsNot Nothing Then
                        Dim tMinLen As Double = Double.MaxValue
                        Dim tMinPt As MxDrawPoint = New MxDrawPoint
                        For i As Integer = 0 To tPts.Count - 1
                            If tPts.Item(i).DistanceTo(tPed) < tMinLen Then
                                tMinLen = tPts.Item(i).DistanceTo(tPed)
                                tMinPt = tPts.Item(i)
                            End If
                        Next
                        pArc1 = MxBase.MxGraphic.GraphicConstruct.ConstructArc(sPt, tMinPt, EndPt)
                        newBulge = MxBase.MxMath.PolylineUtil.GetBulge(pArc1.StartAngle, pArc1.EndAngle)
                    End If
                Else
                    pArc1 = MxBase.MxGraphic.GraphicConstruct.ConstructArc(sPt, StartPt, EndPt)
                    newBulge = MxBase.MxMath.PolylineUtil.GetBulge(pArc1.StartAngle, pArc1.EndAngle)
                End If

                ' The magnitude comes from the rebuilt arc, but the direction follows the old
                ' bulge. A positive old bulge keeps newBulge as is, and any other value negates
                ' it.
                If Me.Bulge > 0 Then
                    Me.Bulge = newBulge
                Else
                    Me.Bulge = -newBulge
                End If
            End If
            ' Reached even when Bulge is 0 or sPt is within 50. In the second case the StartPt
            ' setter discards the point, yet Refresh still runs.
            StartPt = sPt
            Refresh(False)
        End Sub

        ''' <summary>
        ''' Mirrors SetStartPt with the ends swapped. In the fallback branch the old EndPt becomes
        ''' the interior point of an arc through StartPt, EndPt and ePt.
        ''' </summary>
        Public Sub SetEndPt(ByVal ePt As MxDrawPoint)
            If Bulge <> 0 AndAlso ePt.DistanceTo(StartPt) >= 50 Then
                Dim newBulge As Double = 0
                Dim pArc1 As MxDrawArc = MxBase.MxGraphic.GraphicConstruct.ConstructArc(m_DbM.CptCadObj, StartPt, EndPt, Me.Bulge)
                Dim tLine As MxDrawLine = New MxDrawLine
                tLine.StartPoint = pArc1.Center
                tLine.EndPoint = ePt
                Dim tPts As MxDrawPoints = pArc1.IntersectWith(tLine, MCAD_McExtendOption.mcExtendNone)
                Dim tPed As MxDrawPoint
                If tPts IsNot Nothing AndAlso tPts.Count = 1 Then
                    tPed = MxBase.MxMath.GeometryMath.GetPedalPoint(pArc1.Center, StartPt, ePt)
                    tLine.StartPoint = pArc1.Center
                    tLine.EndPoint = tPed
                    tPts = pArc1.IntersectWith(tLine, MCAD_McExtendOption.mcExtendOtherEntity)
                    If tPts IsNot Nothing Then
                        Dim tMinLen As Double = Double.MaxValue
                        Dim tMinPt As MxDrawPoint = New MxDrawPoint
                        For i As Integer = 0 To tPts.Count - 1
                            If tPts.Item(i).DistanceTo(tPed) < tMinLen Then
                                tMinLen = tPts.Item(i).DistanceTo(tPed)
                                tMinPt = tPts.Item(i)
                            End If
                        Next
                        pArc1 = MxBase.MxGraphic.GraphicConstruct.ConstructArc(StartPt, tMinPt, ePt)
                        newBulge = MxBase.MxMath.PolylineUtil.GetBulge(pArc1.StartAngle, pArc1.EndAngle)
                    End If
                Else
                    pArc1 = MxBase.MxGraphic.GraphicConstruct.ConstructArc(StartPt, EndPt, ePt)
                    newBulge = MxBase.MxMath.PolylineUtil.GetBulge(pArc1.StartAngle, pArc1.EndAngle)
                End If
                If Me.Bulge > 0 Then
                    Me.Bulge = newBulge
                Else
                    Me.Bulge = -newBulge
                End If
            End If
            EndPt = ePt
            Refresh(False)
        End Sub

        ''' <summary>
        ''' 设置曲线路径点集
        ''' </summary>
        Sub SetLocationCuve(sPt As MxDrawPoint, ePt As MxDrawPoint, Optional bulge As Double = 0)
            ' Writes both points and the bulge in one call, bypassing the 50-unit check in the
            ' StartPt and EndPt setters. The default bulge of 0 gives a straight curve.
            XComponentParam.SetCurveComponentLocationPoints(mCus, sPt, ePt, bulge)
            Refresh()
        End Sub

        ''' <summary>
        ''' 获取曲线路径 可能返回nothing
        ''' </summary>
        Public Overridable Function GetLocationCuve() As MxDrawPolyline
            Return XComponentParam.GetCurveComponentLocation(mCus)
        End Function

        ''' <summary>
        ''' 绘制宽度
        ''' </summary>
        Public Overridable Function GetDrawWidth() As Integer
            ' CType throws InvalidCastException if the attached symbol is not an XSymbleCurve.
            Return CType(mXSymble, XSymbleCurve).GetWidth()
        End Function

        ''' <summary>
        ''' 获取构件的轮廓
        ''' </summary>
        Public Overrides Function GetGeometry() As MxDrawPolyline
            Dim pl As MxDrawPolyline = GetLocationCuve
            ' The location curve is offset by half the symbol width on each side. `/` yields a
            ' Double, so a width of 201 gives an offset of 100.5. A Nothing result from the
            ' offset, for example when the location curve is unavailable, makes the whole method
            ' return Nothing.
            Dim pline As MxDrawPolyline = XComponentParam.GetOffsetProfile(pl, GetDrawWidth / 2)
            If pline Is Nothing Then
                Return Nothing
            End If
            ' The outline is marked closed so it forms a region. The curve's angle, computed from
            ' the entity's ObjectID, is stored on the outline under _Code_Data_Angle at index 0.
            pline.IsClosedStatus = True
            pline.SetxDataDouble(_Code_Data_Angle, 0,
                                 XComponentParam.GetCurveComponentAng(mCadObj, mCus.ObjectID))

            Return pline
        End Function

    End Class


End Namespace
