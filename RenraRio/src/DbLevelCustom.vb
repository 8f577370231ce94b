''' <summary>
''' 楼层
''' </summary>
Public Class DbLevelCustom

    ''' <summary>
    ''' Fills the two ByRef levels according to the component type string. A type matched by no Case
    ''' leaves both outputs as the caller set them, which is 0 in both JudgeLevelInter overloads.
    ''' Each Case casts with CType, so an instance whose class does not match its type string throws
    ''' InvalidCastException.
    ''' </summary>
    Public Shared Sub GetTopLevel(ByVal pIns As XDbInstance.XInstance, ByRef topLevel As Double, ByRef bottomLevel As Double)
        Dim mType As String = pIns.ComponentType
        Select Case mType
            Case XDbInstance.EComponentType.ColumnTriangle
                Dim ifRect As XDbInstance.XInstanceIndependentFoundation = CType(pIns, XDbInstance.XInstanceIndependentFoundation)
                topLevel = ifRect.TopLevel
                bottomLevel = ifRect.BottomLevel
            Case XDbInstance.EComponentType.PrimaryRectColumn
                Dim column As XDbInstance.XInstanceColumn = CType(pIns, XDbInstance.XInstanceColumn)
                topLevel = column.TopLevel
                bottomLevel = column.BottomLevel
            ' This Case compares against a literal string rather than an EComponentType member, so
            ' only an instance whose ComponentType is exactly that text takes the core-wall
            ' branch.
            Case "参照墙"
                Dim mWall As XDbInstance.XInstanceCoreWall = CType(pIns, XDbInstance.XInstanceCoreWall)
                topLevel = mWall.TopLevel
                bottomLevel = mWall.BottomLevel
            Case XDbInstance.EComponentType.Beam
                Dim beam As XDbInstance.XInstanceBeam = CType(pIns, XDbInstance.XInstanceBeam)
                ' A beam stores no absolute top; its top is the top level of its own floor plus
                ' the start offset. For example, a floor top of 3.0 and an offset of -0.05 give a
                ' top of 2.95, and a height of 600 gives a bottom of 2.95 - 0.6 = 2.35.
                Dim owFloor As FloorLevel = m_DbM.FloorManager.GetFloorLevelByFloorId(beam.FloorId)
                Dim startHight As Double = beam.StartLevelOffset
                topLevel = startHight + owFloor.TopLevel
                bottomLevel = topLevel - beam.Height / 1000

            Case XDbInstance.EComponentType.FoundationBeam
                Dim fb As XDbInstance.XInstanceFoundationBeam = CType(pIns, XDbInstance.XInstanceFoundationBeam)
                ' A foundation beam stores its own top, and its bottom is derived as for beams,
                ' with the height scaled by 1/1000.
                topLevel = fb.TopLevel
                bottomLevel = topLevel - fb.Height / 1000
        End Select
    End Sub

    ''' <summary>
    ''' 判断是否有交集
    ''' </summary>
    ''' <param name="baseIns"></param>
    ''' <param name="judgeIns"></param>
    ''' <returns></returns>
    Public Shared Function JudgeLevelInter(ByVal baseIns As XDbInstance.XInstance, judgeIns As XDbInstance.XInstance) As Boolean
        Dim mTopLevel As Double = 0
        Dim mBottomLevel As Double = 0
        ' Both elements are resolved to a top and bottom through the same lookup, and an
        ' unsupported type yields 0 to 0.
        DbLevelCustom.GetTopLevel(baseIns, mTopLevel, mBottomLevel)
        Dim jdgFTL As Double = 0.0
        Dim jdgFBL As Double = 0.0
        DbLevelCustom.GetTopLevel(judgeIns, jdgFTL, jdgFBL)
        Dim isTopLevelInter As Boolean = False
        Dim isBottomLevelInter As Boolean = False
        ' Comparisons are strict, so elements that only touch at a shared level do not count.
        ' The base's top or bottom lying inside the judged range counts, and so does a base
        ' range that contains the judged range. For example, base 0..6 against judged 2..4
        ' returns True.
        If mTopLevel >= jdgFTL AndAlso mBottomLevel <= jdgFBL AndAlso jdgFTL > jdgFBL Then
            isTopLevelInter = True
        End If
        If mTopLevel < jdgFTL AndAlso mTopLevel > jdgFBL Then
            isTopLevelInter = True
        End If
        If mBottomLevel < jdgFTL AndAlso mBottomLevel > jdgFBL Then
            isBottomLevelInter = True
        End If

        If isTopLevelInter OrElse isBottomLevelInter Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' 判断是否有交集
    ''' </summary>
    ''' <param name="mTopLevel"></param>
    ''' <param name="mBottomLevel"></param>
    ''' <param name="judgeIns"></param>
    ''' <returns></returns>
    Public Shared Function JudgeLevelInter(ByVal mTopLevel As Double, mBottomLevel As Double, judgeIns As XDbInstance.XInstance) As Boolean

        Dim jdgFTL As Double = 0.0
        Dim jdgFBL As Double = 0.0
        DbLevelCustom.GetTopLevel(judgeIns, jdgFTL, jdgFBL)

        Dim isTopLevelInter As Boolean = False
        Dim isBottomLevelInter As Boolean = False
        ' These are the same tests as the instance overload, with the base range passed in. The
        ' containment test uses inclusive bounds, so identical ranges such as 0..3 against 0..3
        ' return True, while base 3..6 against judged 0..3 only touches and returns False.
        ' Requiring jdgFTL > jdgFBL keeps a zero-height judged range, such as the 0..0 from an
        ' unsupported type, from counting as contained.
        If mTopLevel >= jdgFTL AndAlso mBottomLevel <= jdgFBL AndAlso jdgFTL > jdgFBL Then
            isTopLevelInter = True
        End If
        If mTopLevel < jdgFTL AndAlso mTopLevel > jdgFBL Then
            isTopLevelInter = True
        End If

        If mBottomLevel < jdgFTL AndAlso mBottomLevel > jdgFBL Then
            isBottomLevelInter = True
        End If

        If isTopLevelInter OrElse isBottomLevelInter Then
            Return True
        End If
        Return False
    End Function

End Class
